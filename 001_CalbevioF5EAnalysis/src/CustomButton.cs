/*
 * A Windows Forms button that paints only an image from its ImageList. Hovering, or setting a
 * toggle button pressed, selects the image one index past ImageIndex, and leaving selects
 * ImageIndex again. These handlers store the index in mouseImage, set isSet and invalidate, so
 * OnPaint draws that image on the next redraw.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
    class CustomButton : Button
    {
        private bool isSet;
        private bool mouseDown;
        /// <summary>
        /// Index into ImageList chosen by the mouse handlers; with ImageIndex 2, hover or pressed
        /// gives 3.
        /// </summary>
        private int mouseImage;
        /// <summary>
        /// Fixed at construction; only toggle buttons keep a pressed state.
        /// </summary>
        private bool isToggle;
        private bool pressed;
        private ToolTip toolTip = new ToolTip();

        public CustomButton(string ToolTipText, bool IsToggle)
        {
            toolTip.SetToolTip(this, ToolTipText);
            isToggle = IsToggle;
        }

        public bool IsPressed
        {
            get
            {
                return pressed;
            }
            set
            {
                // Non-toggle buttons ignore this assignment.
                if (isToggle)
                {
                    pressed = value;

                    if (pressed)
                        mouseImage = ImageIndex + 1;
                    else
                        mouseImage = ImageIndex;

                    isSet = true;
                    Invalidate();
                }
            }
        }

        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            mouseDown = true;
            if (isToggle)
                pressed = !pressed;
            base.OnMouseDown(mevent);
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            mouseDown = false;
            base.OnMouseUp(mevent);
        }

        protected override void OnMouseHover(EventArgs e)
        {
            mouseImage = ImageIndex + 1;
            isSet = true;
            Invalidate();
            base.OnMouseHover(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            // A pressed toggle button keeps its highlighted image after the pointer leaves.
            if (!isToggle || (isToggle && !pressed))
            {
                mouseImage = ImageIndex;
                isSet = true;
                Invalidate();
                base.OnMouseLeave(e);
            }
        }

        protected override void OnPaint(PaintEventArgs pevent)
        {
            Image image = Image;
            Graphics g = pevent.Graphics;
            int offSet = 0;
            if (ImageList != null)
            {
                // Until a handler sets isSet, the Image property is drawn instead.
                if (isSet)
                    image = ImageList.Images[mouseImage];
                // A held or pressed button is drawn one pixel right and down.
                if (mouseDown || (isToggle && pressed))
                    offSet = 1;
                g.DrawImage(image, offSet, offSet, Width, Height);
            }
        }
    }
}
