/*
 * Holds a drag-and-place question made of a background image string, source items (Resouces) and
 * drop targets. Each source item and drop target is a RecInfo that pairs a group number with a
 * RectangleInfo. Correct and candidate answers are kept as plain rectangles. None of the lists is
 * created here, so each stays null until assigned. Of the members declared here, only
 * BackgroundImage and DragType appear in a property grid.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace DalviVo.Models
{
	[Serializable]
    public class SelectAndPlaceQuestion : BaseQuestion
    {
        [Description("Allow you to specify the background image. The background image is a compulsory item the defines the question content.")]
        [DisplayName("Background Image")]
        [Editor(typeof(StringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string  BackgroundImage { get; set; }

        /// <summary>
        /// SingleInstance is 0, so single-instance dragging is the default.
        /// </summary>
        [Description("Defines the logic of item dragging. If Mutiple Instance, each dragged item can be used more than once")]
        [DisplayName("Drag Type")]
        public DragTypeEnum DragType { get; set; }
      
        [Browsable(false)]
        public List<RecInfo> Resouces { get; set; }
        [Browsable(false)]
        public List<RecInfo> Targets { get; set; }

        [Browsable(false)]
        public List<RectangleInfo> CorrectAnswers { get; set; }

  
        [Browsable(false)]
        public List<RectangleInfo> UserAnswers { get; set; }

        /// <summary>
        /// Because of Browsable(false), this description never shows in the grid.
        /// </summary>
        [Description("Defines the group number to which the selected source object or target place belongs. The candidate can drag object only between source object and target place belonging to the same group.")]
        [DisplayName("Group Index")]
        [Browsable(false)]
        public int GroupIndex { get; set; }

        [Browsable(false)]
        public string CorrectImageAnswer { get; set; }
        


        public enum DragTypeEnum
        {
            SingleInstance = 0,
            MultipleInstance = 1
        }
    }
    /// <summary>
    /// Ties a rectangle to a group number; per the GroupIndex description, dragging is allowed only
    /// within one group.
    /// </summary>
    [Serializable]
    public class RecInfo
    {
        public int Group { get; set; }
        public RectangleInfo Info { get; set; }
    }
    /// <summary>
    /// A rectangle of the question's picture; a default one (all zero) marks an empty answer slot.
    /// </summary>
    [Serializable]
    public class RectangleInfo
    {
        public int X { get; set; }
        public int Y { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
    }
}
