/*
 * Holds a multiple-choice question's data for serialization and for editing in a property grid.
 * Settings shown in the grid carry DisplayName and Description text. The choice lists, correct
 * answers and candidate answers are marked Browsable(false), so they stay out of the grid.
 * LastChoiceLetter and NumberOfChoices each wrap a public field and store whatever is assigned,
 * with no check and no conversion between them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;

namespace DalviVo.Models
{
	[Serializable]
    public class MultipleChoiceQuestion : BaseQuestion
    {
        [Browsable(false)]
        [Description("Defines if choice randomization is allowed. If False, the order of choices will always remain original.")]
        [DisplayName("Allow Shuffle Choices")]
        public bool AllowShuffleChoices { get; set; }

        /// <summary>
        /// SingleSelect is 0, so a new instance with no assigned AnswerType starts as single
        /// select.
        /// </summary>
        [DisplayName("Answer Type")]
        [Description("Defines the number of choices the candidate can select when answering the question (one or serval)")]
        public AnswerTypeEnum AnswerType { get; set; }

        [Browsable(false)]
        [Description("Used only with questions that have the Answer Type property set to Mutiple Select. If true, the number of choices the candidate can select will be limited by the number of correct choices.")]
        [DisplayName("Check Number of Selected")]
        public bool CheckNumberOfSelected { get; set; }


        /// <summary>
        /// The backing field is public, so it can be set directly without going through the
        /// property. It starts at D, which matches the default of four choices.
        /// </summary>
        public string lastChoiceLetter = "D";
        [DisplayName("Last Choice Letter")]
        [Description("Defines the number of choices using the letter of the last choice. For example, the letter D means 4 choices. To specify the number of choices, you can use either the Number of Choices or the Last Choice Letter property.")]
        public string LastChoiceLetter
        {
            get { return lastChoiceLetter; }
            set
            {
                lastChoiceLetter = value;
            }
        }


        public int numberOfChoices = 4;
        [DisplayName("Number Of Choices")]
        [Description("Defines the number of choices. To specify the number of choices, you can use either the Number of Choices or the Last Choice Letter property.")]
        public int NumberOfChoices
        {
            get { return numberOfChoices; }
            set
            {
                numberOfChoices = value;
              
            }
        }

        /// <summary>
        /// The constructor creates none of these lists, so Choices, ExamChoices, CorrectAnswers and
        /// UserAnswers stay null until assigned.
        /// </summary>
        [Browsable(false)]
        public List<string> Choices { get; set; }
        [Browsable(false)]
        public List<string> ExamChoices { get; set; }

        /// <summary>
        /// CorrectAnswers holds indexes while CorrectAnswersString keeps a separate text form, and
        /// nothing here keeps the two in step.
        /// </summary>
        [Browsable(false)]
        public List<int> CorrectAnswers { get; set; }

        [Browsable(false)]
        public string CorrectAnswersString { get; set; }

        [Browsable(false)]
        public List<int> UserAnswers { get; set; }

        public enum AnswerTypeEnum
        {
            SingleSelect = 0,
            MultipleSelect = 1
        }

        public MultipleChoiceQuestion()
        {

        }
    
    }
}
