/*
 * Lets a user drag rectangular pieces of a picture from source areas onto target areas, and
 * returns where each piece went as a list of answers. The constructor stores the picture, the
 * source and target regions and any saved answers. The first paint replays those answers onto a
 * copy of the picture. MouseDown picks up a piece, MouseMove sets canDrop by comparing groups, and
 * MouseUp redraws the piece and updates listMove, listRecive and listAnswer. Reset restores the
 * picture and clears that state, and OK hands listAnswer to the callback and closes the form. A
 * type of 0 turns off the outlines and all dragging.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DalviVo.Models;

namespace Player
{
    public class frmSelectAndPlace : Form
    {
        /// <summary>
        /// Source regions with their group numbers, which the mouse handlers search to find the
        /// group under the cursor.
        /// </summary>
        private List<RecInfo> resources = new List<RecInfo>();

        /// <summary>
        /// Target regions with their group numbers, searched the same way as resources.
        /// </summary>
        private List<RecInfo> targets = new List<RecInfo>();

        /// <summary>
        /// Source rectangles in resources order, built once by configLayout and outlined on every
        /// paint.
        /// </summary>
        private List<Rectangle> listSource = new List<Rectangle>();

        /// <summary>
        /// Target rectangles in targets order; a target's position in this list is its slot in
        /// listAnswer.
        /// </summary>
        private List<Rectangle> listTarget = new List<Rectangle>();

        /// <summary>
        /// Rectangles whose piece has been moved away; in SingleInstance mode a source listed here
        /// cannot be picked again.
        /// </summary>
        private List<Rectangle> listMove = new List<Rectangle>();

        /// <summary>
        /// Rectangles now holding a dropped piece; in SingleInstance mode a target listed here
        /// refuses drops and can be picked up from.
        /// </summary>
        private List<Rectangle> listRecive = new List<Rectangle>();

        /// <summary>
        /// One entry per target index holding the source rectangle placed there; a default
        /// RectangleInfo marks an empty slot. It starts as the caller's list, so drops change that
        /// list in place until Reset replaces it.
        /// </summary>
        private List<RectangleInfo> listAnswer = new List<RectangleInfo>();

        private Pen m_penActiveBorder = new Pen(SystemColors.ActiveBorder);

        /// <summary>
        /// Receives listAnswer when OK is clicked.
        /// </summary>
        public frmMain.SaveDragAndDropDelegate SaveDragAndDropDelegateCallback;

        /// <summary>
        /// Zero makes the paint and mouse handlers return at once.
        /// </summary>
        private int type;

        /// <summary>
        /// "SingleInstance" makes a drag move the piece, filling the spot it left with white and
        /// letting a target hold only one piece; any other value copies pieces and leaves sources
        /// untouched.
        /// </summary>
        private string dragType;

        private Image image;

        /// <summary>
        /// Group of the area where the drag began, compared by MouseMove with the group under the
        /// cursor.
        /// </summary>
        private int currentGroup;

        /// <summary>
        /// Non-null while a piece is held; MouseUp only acts when it is set, and it clones the
        /// piece again from oldRect.
        /// </summary>
        private Image copyImage;

        /// <summary>
        /// Rectangle the held piece was taken from.
        /// </summary>
        private Rectangle oldRect;

        /// <summary>
        /// 1 when the held piece came from a source, 2 when it came from a target.
        /// </summary>
        private int lastPick;

        /// <summary>
        /// Index in listTarget of the target the piece was taken from.
        /// </summary>
        private int lastIndex;

        /// <summary>
        /// Set by MouseMove; while false MouseUp does nothing. It keeps its value until the cursor
        /// passes over another source or target area with the left button held.
        /// </summary>
        private bool canDrop = true;

        /// <summary>
        /// True until the first paint, so saved answers are replayed only once.
        /// </summary>
        private bool canRun = true;

        private IContainer components;

        private Panel panel1;

        private PictureBox pictureBox1;

        private Panel panel2;

        private Button btnReset;

        private Button button2;

        /// <summary>
        /// InitializeComponent has to run before configLayout, because configLayout assigns
        /// pictureBox1.Image. A null answer list becomes an empty one, so later code can index and
        /// add to it.
        /// </summary>
        public frmSelectAndPlace(int tp, string dragTp, Image img, List<RecInfo> res, List<RecInfo> ts, List<RectangleInfo> info, frmMain.SaveDragAndDropDelegate SaveDragAndDropDelegateCallbackFn)
        {
            InitializeComponent();
            type = tp;
            image = img;
            resources = res;
            targets = ts;
            dragType = dragTp;
            listAnswer = info;
            if (listAnswer == null)
            {
                listAnswer = new List<RectangleInfo>();
            }
            SaveDragAndDropDelegateCallback = SaveDragAndDropDelegateCallbackFn;
            configLayout();
        }

        /// <summary>
        /// Copies each region's Info into a Rectangle. Without targets it returns early and
        /// listTarget stays empty, so nothing can be dropped.
        /// </summary>
        private void configLayout()
        {
            pictureBox1.Image = image;
            if (resources != null && resources.Count > 0)
            {
                foreach (RecInfo resource in resources)
                {
                    listSource.Add(new Rectangle(resource.Info.X, resource.Info.Y, resource.Info.Width, resource.Info.Height));
                }
            }
            if (targets == null || targets.Count <= 0)
            {
                return;
            }
            foreach (RecInfo target in targets)
            {
                listTarget.Add(new Rectangle(target.Info.X, target.Info.Y, target.Info.Width, target.Info.Height));
            }
        }

        /// <summary>
        /// Outlines every source and target. On the first paint it pairs target i with answer i and
        /// stops at the shorter list, so 3 targets with 2 answers replay only targets 0 and 1.
        /// Assigning pictureBox1.Image causes another paint; canRun keeps that paint from replaying
        /// again.
        /// </summary>
        private void pictureBox1_Paint(object sender, PaintEventArgs e)
        {
            if (type == 0)
            {
                return;
            }
            if (listSource.Count > 0)
            {
                e.Graphics.DrawRectangles(m_penActiveBorder, listSource.ToArray());
            }
            if (listTarget.Count > 0)
            {
                e.Graphics.DrawRectangles(m_penActiveBorder, listTarget.ToArray());
            }
            if (!canRun)
            {
                return;
            }
            if (listAnswer != null && listAnswer.Count > 0 && listTarget.Count > 0)
            {
                Rectangle[] targetAreas = listTarget.ToArray();
                RectangleInfo[] answers = listAnswer.ToArray();
                Bitmap bitmap = new Bitmap(image);
                for (int i = 0; i < targetAreas.Length; i++)
                {
                    if (i >= answers.Length)
                    {
                        break;
                    }
                    // Empty slots, and entries 1 pixel wide or high, are skipped.
                    if (answers[i].Width <= 1 || answers[i].Height <= 1)
                    {
                        continue;
                    }
                    // White fill the size of the piece, drawn over the source in SingleInstance
                    // mode.
                    Bitmap blank = new Bitmap(answers[i].Width, answers[i].Height);
                    using (Graphics graphics = Graphics.FromImage(blank))
                    {
                        Rectangle rect = new Rectangle(0, 0, answers[i].Width, answers[i].Height);
                        graphics.FillRectangle(Brushes.White, rect);
                    }
                    Rectangle source = new Rectangle(answers[i].X, answers[i].Y, answers[i].Width, answers[i].Height);
                    // The piece is cloned before anything is drawn, so it holds the source's
                    // pixels even when the source is blanked afterwards.
                    Image piece = bitmap.Clone(source, bitmap.PixelFormat);
                    using (Graphics canvas = Graphics.FromImage(bitmap))
                    {
                        PointF to = new PointF(targetAreas[i].X, targetAreas[i].Y);
                        PointF from = new PointF(answers[i].X, answers[i].Y);
                        if (dragType == "SingleInstance")
                        {
                            canvas.DrawImage(blank, from);
                        }
                        canvas.DrawImage(piece, to);
                    }
                    // Same bookkeeping as a live drop, so the replayed pieces are treated as
                    // already placed.
                    listMove.Add(source);
                    listRecive.Add(targetAreas[i]);
                }
                pictureBox1.Image = bitmap;
            }
            // Set even when there was nothing to replay, and Reset does not set it back.
            canRun = false;
        }

        /// <summary>
        /// Sources are tried first and targets only if no source was hit. Pieces are cloned from
        /// the displayed image, so a piece already placed on a target is carried with its current
        /// pixels.
        /// </summary>
        private void pictureBox1_MouseDown(object sender, MouseEventArgs e)
        {
            if (type == 0)
            {
                return;
            }
            foreach (Rectangle rectangle in listSource.ToArray())
            {
                // In SingleInstance mode a source in listMove is already blank and cannot be
                // picked.
                if (rectangle.Contains(new Point(e.X, e.Y)) && (dragType != "SingleInstance" || !listMove.Contains(rectangle)))
                {
                    Bitmap bitmap = new Bitmap(pictureBox1.Image);
                    copyImage = bitmap.Clone(rectangle, bitmap.PixelFormat);
                    bitmap.Dispose();
                    oldRect = rectangle;
                    lastPick = 1;
                    break;
                }
            }
            // The group is read from resources, because listSource holds no group numbers.
            if (copyImage != null)
            {
                foreach (RecInfo recInfo in resources.ToArray())
                {
                    Rectangle area = new Rectangle(recInfo.Info.X, recInfo.Info.Y, recInfo.Info.Width, recInfo.Info.Height);
                    if (area.Contains(new Point(e.X, e.Y)))
                    {
                        currentGroup = recInfo.Group;
                        break;
                    }
                }
            }
            if (copyImage == null)
            {
                // lastIndex counts the targets checked before the one under the cursor, so it ends
                // as that target's index. If no target is hit it ends equal to the number of
                // targets.
                lastIndex = 0;
                foreach (Rectangle target in listTarget.ToArray())
                {
                    if (target.Contains(new Point(e.X, e.Y)))
                    {
                        // Only a SingleInstance target that already holds a piece can be picked;
                        // on any other target the click picks nothing.
                        if (dragType != "SingleInstance" || !listRecive.Contains(target))
                        {
                            break;
                        }
                        Bitmap bitmap = new Bitmap(pictureBox1.Image);
                        copyImage = bitmap.Clone(target, bitmap.PixelFormat);
                        bitmap.Dispose();
                        oldRect = target;
                        lastPick = 2;
                        break;
                    }
                    lastIndex++;
                }
                // Runs whether or not a target was picked, so currentGroup follows the last area
                // clicked.
                foreach (RecInfo targetItem in targets.ToArray())
                {
                    Rectangle area = new Rectangle(targetItem.Info.X, targetItem.Info.Y, targetItem.Info.Width, targetItem.Info.Height);
                    if (area.Contains(new Point(e.X, e.Y)))
                    {
                        currentGroup = targetItem.Group;
                        break;
                    }
                }
            }
            if (copyImage != null)
            {
                pictureBox1.Cursor = Cursors.Hand;
            }
        }

        /// <summary>
        /// Only while the left button is held. Sources are checked before targets, and over a
        /// source the method returns before the No cursor is set.
        /// </summary>
        private void pictureBox1_MouseMove(object sender, MouseEventArgs e)
        {
            if (type == 0)
            {
                return;
            }
            if (e.Button == MouseButtons.Left)
            {
                bool overSource = false;
                foreach (RecInfo recInfo in resources.ToArray())
                {
                    Rectangle area = new Rectangle(recInfo.Info.X, recInfo.Info.Y, recInfo.Info.Width, recInfo.Info.Height);
                    if (area.Contains(new Point(e.X, e.Y)))
                    {
                        canDrop = currentGroup == recInfo.Group;
                        overSource = true;
                        break;
                    }
                }
                if (overSource)
                {
                    return;
                }
                foreach (RecInfo targetItem in targets.ToArray())
                {
                    Rectangle area = new Rectangle(targetItem.Info.X, targetItem.Info.Y, targetItem.Info.Width, targetItem.Info.Height);
                    if (area.Contains(new Point(e.X, e.Y)))
                    {
                        canDrop = currentGroup == targetItem.Group;
                        break;
                    }
                }
            }
            else
            {
                // With no button held any drag is dropped, so a release outside the form does not
                // leave a piece held.
                pictureBox1.Cursor = Cursors.Default;
                copyImage = null;
            }
            if (!canDrop)
            {
                pictureBox1.Cursor = Cursors.No;
            }
        }

        /// <summary>
        /// Works on a copy of the displayed image. A drop onto a source is tried first, then a drop
        /// onto a target. The copy is shown only if something was drawn and is disposed otherwise.
        /// </summary>
        private void pictureBox1_MouseUp(object sender, MouseEventArgs e)
        {
            if (type == 0)
            {
                return;
            }
            Image dropped = null;
            Bitmap bitmap = new Bitmap(pictureBox1.Image);
            if (!canDrop)
            {
                bitmap.Dispose();
                return;
            }
            if (copyImage != null)
            {
                foreach (Rectangle rectangle in listSource.ToArray())
                {
                    // In SingleInstance mode a source accepts a drop only when it has been emptied
                    // (in listMove) and does not hold a piece, such as dragging a piece from a
                    // target back to its blank source.
                    if (rectangle.Contains(new Point(e.X, e.Y)) && (dragType != "SingleInstance" || (!listRecive.Contains(rectangle) && listMove.Contains(rectangle))))
                    {
                        Bitmap blank = new Bitmap(oldRect.Width, oldRect.Height);
                        using (Graphics graphics = Graphics.FromImage(blank))
                        {
                            Rectangle rect = new Rectangle(0, 0, oldRect.Width, oldRect.Height);
                            graphics.FillRectangle(Brushes.White, rect);
                        }
                        // Cloned from oldRect before that area is blanked or restored, so it keeps
                        // the moved pixels.
                        Image piece = bitmap.Clone(oldRect, bitmap.PixelFormat);
                        using (Graphics canvas = Graphics.FromImage(bitmap))
                        {
                            PointF to = new PointF(rectangle.X, rectangle.Y);
                            PointF from = new PointF(oldRect.X, oldRect.Y);
                            // A source left behind is filled white, and a target taken from shows
                            // its part of the original picture again.
                            if (dragType == "SingleInstance" && lastPick != 2)
                            {
                                canvas.DrawImage(blank, from);
                            }
                            else if (lastPick == 2)
                            {
                                canvas.DrawImage(image, oldRect, oldRect, GraphicsUnit.Pixel);
                            }
                            canvas.DrawImage(piece, to);
                        }
                        // The drop rectangle is now marked as holding a piece, and oldRect as
                        // vacated.
                        listMove.Remove(rectangle);
                        listRecive.Remove(oldRect);
                        listMove.Add(oldRect);
                        listRecive.Add(rectangle);
                        // A piece taken back from target lastIndex leaves that target empty, so
                        // its answer slot is cleared.
                        if (lastPick == 2)
                        {
                            listAnswer[lastIndex] = new RectangleInfo();
                            listRecive.Remove(oldRect);
                        }
                        dropped = bitmap;
                        break;
                    }
                }
                // targetIndex ends as the index of the target under the cursor and is used as its
                // answer slot.
                int targetIndex = 0;
                foreach (Rectangle target in listTarget.ToArray())
                {
                    if (target.Contains(new Point(e.X, e.Y)))
                    {
                        if (dragType == "SingleInstance" && listRecive.Contains(target))
                        {
                            continue;
                        }
                        Bitmap blank = new Bitmap(oldRect.Width, oldRect.Height);
                        using (Graphics graphics = Graphics.FromImage(blank))
                        {
                            Rectangle rect = new Rectangle(0, 0, oldRect.Width, oldRect.Height);
                            graphics.FillRectangle(Brushes.White, rect);
                        }
                        Image piece = bitmap.Clone(oldRect, bitmap.PixelFormat);
                        using (Graphics canvas = Graphics.FromImage(bitmap))
                        {
                            PointF to = new PointF(target.X, target.Y);
                            PointF from = new PointF(oldRect.X, oldRect.Y);
                            // The piece is drawn before oldRect is blanked, so in SingleInstance
                            // mode the spot it left, source or target, turns white.
                            canvas.DrawImage(piece, to);
                            if (dragType == "SingleInstance")
                            {
                                canvas.DrawImage(blank, from);
                            }
                        }
                        listMove.Remove(target);
                        listRecive.Remove(oldRect);
                        listMove.Add(oldRect);
                        listRecive.Add(target);
                        // Default entry written into slot lastIndex when a piece leaves that
                        // target.
                        RectangleInfo emptySlot = new RectangleInfo();
                        // Dragged from a source: slot targetIndex gets that source's rectangle.
                        if (lastPick == 1)
                        {
                            RectangleInfo placed = new RectangleInfo();
                            placed.X = oldRect.X;
                            placed.Y = oldRect.Y;
                            placed.Width = oldRect.Width;
                            placed.Height = oldRect.Height;
                            if (dragType == "SingleInstance")
                            {
                                // Pads listAnswer with empty entries up to index targetIndex, then
                                // stores the source rectangle there. For example, with 1 entry and
                                // targetIndex 3, slots 1 and 2 become empty and slot 3 gets the piece.
                                for (int j = 0; j < targetIndex + 1; j++)
                                {
                                    if (listAnswer.Count < j + 1)
                                    {
                                        listAnswer.Add(new RectangleInfo());
                                        if (j == targetIndex)
                                        {
                                            listAnswer[j] = placed;
                                        }
                                    }
                                    else if (j == targetIndex)
                                    {
                                        listAnswer[j] = placed;
                                    }
                                }
                            }
                            else
                            {
                                // Loops over at least the current list length, so existing slots
                                // beyond targetIndex are kept.
                                int slotCount = listAnswer.Count > targetIndex + 1 ? listAnswer.Count : targetIndex + 1;
                                for (int k = 0; k < slotCount; k++)
                                {
                                    if (listAnswer.Count < k + 1)
                                    {
                                        listAnswer.Add(new RectangleInfo());
                                    }
                                    if (k == targetIndex)
                                    {
                                        listAnswer[k] = placed;
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Moving a piece between targets copies the answer of target lastIndex
                            // into slot targetIndex, then empties slot lastIndex.
                            RectangleInfo moved = new RectangleInfo();
                            // MouseDown sets lastPick to 2 only in SingleInstance mode, so every
                            // target-to-target move is handled here.
                            if (dragType == "SingleInstance")
                            {
                                int slotCount = listAnswer.Count > targetIndex + 1 ? listAnswer.Count : targetIndex + 1;
                                // Example with 2 answers, lastIndex 0 and targetIndex 3: slotCount
                                // is 4; at l 0 slot 0 is copied into moved and then emptied; l 2
                                // and l 3 add slots, and slot 3 gets moved.
                                for (int l = 0; l < slotCount; l++)
                                {
                                    if (listAnswer.Count < l + 1)
                                    {
                                        listAnswer.Add(new RectangleInfo());
                                    }
                                    else if (moved.X == 0 && moved.Y == 0 && moved.Width == 0 && moved.Height == 0)
                                    {
                                        moved.X = listAnswer[lastIndex].X;
                                        moved.Y = listAnswer[lastIndex].Y;
                                        moved.Width = listAnswer[lastIndex].Width;
                                        moved.Height = listAnswer[lastIndex].Height;
                                    }
                                    if (l == targetIndex)
                                    {
                                        listAnswer[l] = moved;
                                    }
                                    if (l == lastIndex)
                                    {
                                        listAnswer[l] = emptySlot;
                                    }
                                }
                            }
                        }
                        dropped = bitmap;
                        break;
                    }
                    targetIndex++;
                }
                if (dropped != null)
                {
                    pictureBox1.Image = dropped;
                }
                else
                {
                    bitmap.Dispose();
                }
                // Cleared after each drop attempt, so the next drag needs a new MouseDown. When
                // canDrop is false the method returns earlier and copyImage stays set until a move
                // with no button clears it.
                copyImage = null;
            }
        }

        /// <summary>
        /// Shows the original picture again and forgets every placement. canRun stays false, so
        /// saved answers are not replayed. The caller's list keeps the entries it had up to this
        /// point, because a new list replaces it.
        /// </summary>
        private void btnReset_Click(object sender, EventArgs e)
        {
            pictureBox1.Image = image;
            listAnswer = new List<RectangleInfo>();
            listMove = new List<Rectangle>();
            listRecive = new List<Rectangle>();
        }

        /// <summary>
        /// The list given to the callback may hold empty slots for targets with no piece.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            SaveDragAndDropDelegateCallback(listAnswer);
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// pictureBox1 sizes itself to the picture inside the scrolling panel1 docked at the top,
        /// and panel2 at the bottom holds Reset and OK. Paint and the three mouse handlers are
        /// wired to pictureBox1 here.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnReset = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.AutoScroll = true;
            this.panel1.AutoScrollMinSize = new System.Drawing.Size(0, 200);
            this.panel1.AutoSize = true;
            this.panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.panel1.Controls.Add(this.pictureBox1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(800, 356);
            this.panel1.TabIndex = 4;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(800, 356);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 0;
            this.pictureBox1.TabStop = false;
            this.pictureBox1.Paint += new System.Windows.Forms.PaintEventHandler(this.pictureBox1_Paint);
            this.pictureBox1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBox1_MouseDown);
            this.pictureBox1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.pictureBox1_MouseMove);
            this.pictureBox1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pictureBox1_MouseUp);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.btnReset);
            this.panel2.Controls.Add(this.button2);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(0, 362);
            this.panel2.Name = "panel2";
            this.panel2.Padding = new System.Windows.Forms.Padding(0, 15, 10, 15);
            this.panel2.Size = new System.Drawing.Size(800, 51);
            this.panel2.TabIndex = 5;
            // 
            // btnReset
            // 
            this.btnReset.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(120)))), ((int)(((byte)(212)))));
            this.btnReset.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
            this.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnReset.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnReset.ForeColor = System.Drawing.Color.White;
            this.btnReset.Location = new System.Drawing.Point(595, 14);
            this.btnReset.Name = "btnReset";
            this.btnReset.Size = new System.Drawing.Size(93, 26);
            this.btnReset.TabIndex = 1;
            this.btnReset.Text = "Reset";
            this.btnReset.UseVisualStyleBackColor = false;
            this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
            // 
            // button2
            // 
            this.button2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(120)))), ((int)(((byte)(212)))));
            this.button2.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control;
            this.button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.button2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.button2.ForeColor = System.Drawing.Color.White;
            this.button2.Location = new System.Drawing.Point(694, 14);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(93, 26);
            this.button2.TabIndex = 2;
            this.button2.Text = "OK";
            this.button2.UseVisualStyleBackColor = false;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // frmSelectAndPlace
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(800, 413);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmSelectAndPlace";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Select And Place";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
