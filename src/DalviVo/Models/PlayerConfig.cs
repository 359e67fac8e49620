/*
 * Serializable on/off switches for the player, such as shuffling, going back, showing answers,
 * pausing, review and a calculator; every flag starts false.
 */
using System;





namespace DalviVo.Models
{
    [Serializable]
    public class PlayerConfig
    {
        public bool isRandomize { get; set; }
        public bool isRandomAnswers { get; set; }

        public bool isPrevious { get; set; }
        public bool isShowAnswer { get; set; }
        public bool isPause { get; set; }

        public bool isQuestionReview { get; set; }
        public bool isShowCalculator { get; set; }
        
        public bool isReview { get; set; }

    }


}
