/*
 * Draws and measures Windows visual-style elements through uxtheme for buttons, toolbars and
 * scroll bars. Each wrapper fixes a theme class name and part 1, passes the caller's value as the
 * state, and hands off to DrawThemeElement or GetThemeContentPadding. Those check IsThemeActive,
 * open theme data for the window handle, and borrow the Graphics' HDC for the native call. They
 * release the HDC and close the theme before returning. Nothing is cached, so every call reopens
 * the theme, and with themes off drawing returns false and padding returns 0.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GallaVio.Windows.Controls
{
    internal partial class ThemeRenderer
    {
        #region Constants

        /// <summary>
        /// Class names handed to OpenThemeData; each wrapper pairs one with part 1 from the
        /// matching DefaultPart constant.
        /// </summary>
        internal const string ButtonClassName = "BUTTON";
        internal const string ToolBarClassName = "TOOLBAR";
        internal const string ScrollBarClassName = "SCROLLBAR";
        internal const short ButtonDefaultPart = 1;
        internal const short ToolBarDefaultPart = 1;
        internal const short ScrollBarDefaultPart = 1;
        
        #endregion

        #region Enumerations
        /// <summary>
        /// Part numbers and state numbers share one enum, so ArrowButton and Normal are both 1; the
        /// wrappers send the value as a state ID with the part fixed at 1, so only its number
        /// matters.
        /// </summary>
        internal enum ScrollBarPart : int
        {
            ArrowButton = 1,
            HorizontalThumb = 2,
            VerticalThumb = 3,
            LowerHorizontalTrack = 4,
            Normal = 1,
            Hot = 2,
            Pressed = 3,
            Disabled = 4
        }

        /// <summary>
        /// Same layout as ScrollBarPart: PushButton and Normal are both 1, and DrawButtonPart
        /// passes the number as the state of part 1.
        /// </summary>
        internal enum ButtonPart : int
        {
            PushButton = 1,
            RadioButton = 2,
            CheckBox = 3,
            GroupBox = 4,
            UserButton = 5,
            Normal = 1,
            Hot = 2,
            Pressed = 3,
            Disabled = 4
        }

        /// <summary>
        /// Checked and HotChecked take 5 and 6, the same numbers as Separator and
        /// VerticalSeparator; DrawToolBarPart sends the number as the state of part 1.
        /// </summary>
        internal enum ToolBarPart : int
        {
            ToolBarButton = 1,
            DropDownButton = 2,
            SplitButton = 3,
            SplitButtonDropDown = 4,
            Separator = 5,
            VerticalSeparator = 6,
            Normal = 1,
            Hot = 2,
            Pressed = 3,
            Disabled = 4,
            Checked = 5,
            HotChecked = 6
        }

        internal enum ThemePart : int
        {
            ThemePartOne = 1,
            ThemePartTwo = 2,
            ThemePartThree = 3,
            ThemePartFour = 4,
            ThemePartFive = 5,
            ThemePartSix = 6,
            ThemePartSeven = 7,
            ThemePartEight = 8
        }

        #endregion



        #region DLLImports
        // which import definitions we need
        [DllImport("uxtheme.dll", SetLastError = true)]
        private static extern bool IsAppThemed();

        /// <summary>
        /// Returns IntPtr.Zero when no theme matches the class; the methods below close any handle
        /// they get with CloseThemeData once done.
        /// </summary>
        [DllImport("uxtheme.dll", SetLastError = true)]
        private static extern IntPtr OpenThemeData(
            IntPtr windowHandle,
            [MarshalAs(UnmanagedType.LPWStr)] string classes);

        [DllImport("uxtheme.dll", SetLastError = true)]
        private static extern int CloseThemeData(IntPtr theme);

        /// <summary>
        /// Both rectangles go by ref to match the native pointer arguments; rect is where the part
        /// is laid out and clipRect limits what is painted.
        /// </summary>
        [DllImport("uxtheme.dll", SetLastError = true)]
        private static extern int DrawThemeBackground(
            IntPtr theme,
            IntPtr hdc,
            Int16 partID,
            Int16 stateID,
            ref RECT rect,
            ref RECT clipRect);

        /// <summary>
        /// The last argument receives the content area that lies inside the part laid out in rect.
        /// </summary>
        [DllImport("uxtheme.dll", SetLastError = true)]
        private static extern int GetThemeBackgroundContentRect(
            IntPtr theme,
            IntPtr hdc,
            Int16 partID,
            Int16 stateID,
            ref RECT rect,
            ref RECT clipRect);
        #endregion

        /// <summary>
        /// Returns the padding of the default button part in state 2.
        /// </summary>
        internal static int GetPushButtonPadding(
            Graphics g, 
            IntPtr hWnd)
        {
            // Measures part 1 of the BUTTON class in state 2, the value ButtonPart names Hot.
            return GetThemeContentPadding(
                g,
                hWnd,
                ButtonClassName,
                ButtonDefaultPart,
                2);
        }

        /// <summary>
        /// Only the button wrapper sets includeBorder, so its background is laid out one pixel
        /// larger on every side yet clipped to bounds.
        /// </summary>
        internal static bool DrawButtonPart(
            Graphics g,
            IntPtr hWnd,
            ButtonPart imageState,
            Rectangle bounds)
        {
            return DrawThemeElement(
                g,
                hWnd,
                ButtonClassName,
                ButtonDefaultPart,
                (short)imageState,
                bounds,
                true);
        }

        internal static int GetToolBarPadding(
            Graphics g, 
            IntPtr hWnd)
        {
            return GetThemeContentPadding(
                g,
                hWnd,
                ToolBarClassName,
                ToolBarDefaultPart,
                2);
        }

        internal static bool DrawToolBarPart(
            Graphics g,
            IntPtr hWnd,
            ToolBarPart imageState,
            Rectangle bounds)
        {
            return DrawThemeElement(
                g,
                hWnd,
                ToolBarClassName,
                ToolBarDefaultPart,
                (short)imageState,
                bounds,
                false);
        }

        internal static int GetScrollBarPadding(
            Graphics g, 
            IntPtr hWnd)
        {
            return GetThemeContentPadding(
                g,
                hWnd,
                ScrollBarClassName,
                ScrollBarDefaultPart,
                2);
        }

        internal static bool DrawScrollBarPart(
            Graphics g,
            IntPtr hWnd,
            ScrollBarPart imageState,
            bool up, 
            Rectangle bounds)
        {
            // When up is false the state is shifted by 4, e.g. Hot (2) becomes 6 and Pressed (3)
            // becomes 7, choosing the second group of arrow-button states.
            short image = (short)imageState;
                
            if (!up)
                image += 4;

            return DrawThemeElement(
                g,
                hWnd,
                ScrollBarClassName,
                ScrollBarDefaultPart,
                image,
                bounds,
                false);
        }


        internal static bool IsThemeActive()
        {
            // The && skips the uxtheme call entirely when the OS reports no theme support.
            return OSFeature.Feature.IsPresent(OSFeature.Themes) && IsAppThemed();
        }

        /// <summary>
        /// Returns the padding of a themed part, the distance from its edge to its content, or 0
        /// when themes are off or the theme cannot be opened.
        /// </summary>
        internal static int GetThemeContentPadding(
            Graphics g,
            IntPtr hWnd,
            string className,
            Int16 partID,
            Int16 stateID)
        {
            int padding = 0;

            if (IsThemeActive())
            {
                IntPtr theme = OpenThemeData(hWnd, className);

                if (theme != IntPtr.Zero)
                {
                    IntPtr hdc = g.GetHdc();
                    // A fixed 100x100 rect is enough because only the top inset is read;
                    // contentRect starts equal to rect, so an unchanged contentRect gives a
                    // padding of 0.
                    RECT rect = new RECT(new Rectangle(0, 0, 100, 100));
                    RECT contentRect = rect;

                    GetThemeBackgroundContentRect(theme, hdc, partID, stateID, ref rect, ref contentRect);
                    g.ReleaseHdc(hdc);
                    CloseThemeData(theme);
                    // Only the top inset is returned, e.g. content starting at 3 in a rect
                    // starting at 0 gives 3; left, right and bottom insets are not measured.
                    padding = contentRect.Top - rect.Top;
                }
            }

            return padding;
        }

        internal static bool DrawThemeElement(
            Graphics g, 
            IntPtr hWnd, 
            string className,
            Int16 partID,
            Int16 stateID,
            Rectangle bounds, 
            bool includeBorder)
        {
            // make sure we can open the theme data
            if (IsThemeActive())
            {

                System.IntPtr theme = OpenThemeData(
                    hWnd,
                    className);

                if (theme != System.IntPtr.Zero)
                {

                    // get the dc
                    IntPtr hdc = g.GetHdc();

                    // create rect and clip region
                    RECT clipRect = new RECT(bounds);
                    // if includeboarder is set, inflate the bounds rectangle by one
                    // pixel in each direction, effectively adding in a border
                    // around the button that can be hit for this draw call
                    if (includeBorder)
                        bounds.Inflate(1, 1);

                    // create bounds rectangle
                    RECT rect = new RECT(bounds);

                    // draw the background in the correct state and correct area
                    DrawThemeBackground(
                        theme,
                        hdc,
                        partID,
                        stateID,
                        ref rect,
                        ref clipRect);

                    // release our hdc
                    g.ReleaseHdc(hdc);

                    // close the theme data
                    CloseThemeData(theme);

                    // True means the theme opened and the draw was issued; the result of
                    // DrawThemeBackground is not inspected.
                    return true;
                }
            }
            return false;
         }
    }
}
