using System.Collections.Generic;
using DalviVo.Models;

namespace Player
{
    /// <summary>
    /// The exam's main window is not in this repository; only the delegate that frmSelectAndPlace
    /// hands its answers to is kept here.
    /// </summary>
    public class frmMain
    {
        public delegate void SaveDragAndDropDelegate(List<RectangleInfo> listAnswer);
    }
}
