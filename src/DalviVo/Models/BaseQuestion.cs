using System;

namespace DalviVo.Models
{
    /// <summary>
    /// Base of the question types; they use none of its members, so it holds none.
    /// </summary>
    [Serializable]
    public class BaseQuestion
    {
    }
}
