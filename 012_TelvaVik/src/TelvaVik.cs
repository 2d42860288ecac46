/*
 * Shows messages to the user in three ways: a blocking DotNetBar task dialog, a timed DotNetBar
 * desktop alert, and a Windows toast notification. The alert's display time comes from the message
 * length unless a fixed duration is given, and a few named colours choose its palette. Each alert
 * is tagged with a running counter shared by all callers. For a toast, the caller's bitmap is
 * centred on a 64-pixel transparent square and saved as a PNG in the temp folder, and that path
 * becomes the toast logo. Each path is recorded, and Dispose deletes the recorded files and then
 * calls ToastNotificationManagerCompat.Uninstall.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.Toolkit.Uwp.Notifications;
using System.Collections.Generic;


namespace TelvaVik
{


    public static class UIAlertUtilities
    {

        /// <summary>
        /// Static and shared by every alert; it goes up by one for each alert that passes the
        /// empty-message checks, and its value is passed as the alert's toast tag.
        /// </summary>
        private static int counterdesktopalert = 0;

        static UIAlertUtilities()
        {
            counterdesktopalert = 0;
        }

        /// <summary>
        /// Blocks until the dialog closes and returns the result reported by TaskDialog.Show. The
        /// background is always red, whatever severity text is passed.
        /// </summary>
        public static eTaskDialogResult SuperBlockingMessage(string severityString, eTaskDialogIcon myicon, string scope, string details, eTaskDialogButton mybuttons, Command[] customcommands)
        {
            return (TaskDialog.Show(new TaskDialogInfo(severityString, myicon, scope, details, mybuttons, eTaskDialogBackgroundColor.Red, null, customcommands, null, "", null, true)));
        }

        /// <summary>
        /// in_position is cast straight to eAlertPosition with no range check, so it must be a
        /// value of that enum. A null or empty message shows nothing and leaves the counter
        /// unchanged.
        /// </summary>
        public static void SuperNonBlockingWarningMessage(System.Windows.Forms.Control controlloParente, string messaggio, Color BackColor, int in_position, int messageFixedDurationInSeconds = 0)
        {
            if (messaggio == null) return;
            if (messaggio == "") return;

            // implemento un automatismo che calcola il timeout di visualizzazione in base alla lunghezza del messaggio passato
            int timeout = 0;
            // A positive fixed duration wins: 3 gives 3000 ms. Otherwise each character adds 150
            // ms: 40 characters give 6000 ms, and 100 characters give 15000 ms, capped to 10000.
            if (messageFixedDurationInSeconds > 0)
            {
                timeout = messageFixedDurationInSeconds * 1000;
            }
            else
            {
                // tempo di visualizzazione pari a 150 millisecondi per ogni carattere
                timeout = messaggio.Length * 150;
                if (timeout > 10000) // timeout massimo pari a 10 secondi
                    timeout = 10000;
            }
            // The one-second floor applies to both branches: a 5-character message gives 750 ms,
            // which is raised to 1000. The result is later divided by 1000 with integer division,
            // so 6750 ms becomes 6 seconds.
            if (timeout < 1000)
                timeout = 1000;  // timeout minimo pari a 1 secondo

            if (string.IsNullOrEmpty(messaggio))
            {
                return;
            }

            // per poter chiudere le finestre di desktop alert in cascata passo un progressivo
            counterdesktopalert = counterdesktopalert + 1;


            eDesktopAlertColor mycolor;

            // Orange is the fallback for any colour not matched below. Matching uses Color
            // equality, which also compares whether a colour is named, so Color.FromArgb(255, 0,
            // 0) does not match Color.Red and stays orange.
            mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.LightOrange;

            if (BackColor == Color.Red)
            {
                mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.DarkRed;
            }
            if (BackColor == Color.Yellow)
            {
                mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.LightYellow;
            }
            if (BackColor == Color.Green || BackColor == Color.LightGreen)
            {
                mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.Green;
            }
            if (BackColor == Color.Orange)
            {
                mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.LightOrange;
            }
            if (BackColor == Color.AliceBlue)
            {
                mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.White ;
            }
            if (BackColor == Color.Blue)
            {
                mycolor = (eDesktopAlertColor)(int)DevComponents.DotNetBar.Controls.eDesktopAlertColor.White;
            }

            // posizione
            eAlertPosition mypos = (eAlertPosition)(int)in_position;


            // Link clicks inside the alert text go to this handler, which does nothing; the expiry
            // action passed below also does nothing.
            MarkupLinkClickEventHandler OnClickLink = (object o, DevComponents.DotNetBar.MarkupLinkClickEventArgs ie) =>
            {
            };


            // showing non blocking infowindow
            DevComponents.DotNetBar.Controls.DesktopAlert.Show(messaggio, symbol: "\uF005", symbolSet: DevComponents.DotNetBar.eSymbolSet.Awesome, symbolColor: System.Drawing.Color.Empty,
               background: mycolor, position: mypos,
               timeoutSec: timeout / 1000,
               toastTag: (long)counterdesktopalert,
               toastExpiredAction: (o) => { },
               onclicklink: OnClickLink, parent: controlloParente);
        }

        public static void SuperNonBlockingWarningMessage(System.Windows.Forms.Control controlloParente, string messaggio, Color BackColor, int messageFixedDurationInSeconds = 0)
        {
            // richiama la precedente overloaded con posizione predefinita a 2 
            UIAlertUtilities.SuperNonBlockingWarningMessage(controlloParente, messaggio, BackColor, 2, messageFixedDurationInSeconds);
        }
    }

    /// <summary>
    /// Each instance tracks the temp files it creates for toast logos so that Dispose can remove
    /// them.
    /// </summary>
    public class WindowsNotification : IDisposable
    {
        private List<String> DynamicallyCreatedMemberImagePath;
        private List<String> DynamicallyCreatedToastImagePath;

        public WindowsNotification()
        {

            DynamicallyCreatedMemberImagePath = new List<String>();
            DynamicallyCreatedToastImagePath = new List<String>();

        }

        /// <summary>
        /// Deletes each recorded path that still exists. Delete errors are caught and ignored, so
        /// one locked file does not stop the loop.
        /// </summary>
        public void Dispose()
        {
            foreach (String s in DynamicallyCreatedMemberImagePath)
            {
                if (System.IO.File.Exists(s))
                {
                    try
                    {
                        System.IO.File.Delete(s);
                    }
                    catch (Exception ex)
                    {

                    }
                }
            }

            foreach (String s in DynamicallyCreatedToastImagePath)
            {
                if (System.IO.File.Exists(s))
                {
                    try
                    {
                        System.IO.File.Delete(s);
                    }
                    catch (Exception ex)
                    {

                    }
                }
            }
            ToastNotificationManagerCompat.Uninstall();

        }



        public void ToastNotification(string title, string message, Bitmap myImage, System.Drawing.Color BackgroundColor)
        {



            // The expiration time

            System.Int32 durationsec;
            int dim = 64; // default

            // A fresh temp path per call, with ".png" appended; the file created by
            // GetTempFileName itself is recorded first, so Dispose deletes both.
            string tempFileName = Path.GetTempFileName();
            DynamicallyCreatedMemberImagePath.Add(tempFileName);
            DynamicallyCreatedMemberImagePath.Add(tempFileName + ".png");




            // Bitmap and Graphics are disposed by the using blocks, and the saved file keeps the
            // image. Offsets centre the source: a 48×48 image lands at offset 8. A 100-pixel image
            // gets offset -18 and is cropped to the middle 64 pixels.
            using (Bitmap original = new Bitmap(dim, dim))
            {
                using (Graphics graphics = Graphics.FromImage(original))
                {
                    // clear
                    graphics.Clear(System.Drawing.Color.Transparent);
                    graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;
                    graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
                    int offsetX = (dim - myImage.Width) / 2;
                    int offsetY = (dim - myImage.Height) / 2;

                    // image
                    graphics.DrawImage(myImage, offsetX, offsetY, myImage.Width, myImage.Height);
                }
                // Encode your image as PNG
                try
                {
                    // Writes to the last recorded entry, the ".png" path. A failed save is caught
                    // and ignored, and the toast is still shown with that path.
                    original.Save(DynamicallyCreatedMemberImagePath[DynamicallyCreatedMemberImagePath.Count - 1], System.Drawing.Imaging.ImageFormat.Png);
                }
                catch (Exception ex)
                {

                }
            }

            // calcolo il numero di secondi attraverso una formula dipendente dalla lunghezza della stringa -
            int numsecondsint = 150 * message.Length;  // 150 millisecondi ogni carattere
            // The total is in milliseconds and is truncated to whole seconds: 20 characters give
            // 3000 ms, which is 3 s. 5 characters give 750 ms, which truncates to 0 and is raised
            // to 1. Unlike the desktop alert, there is no upper cap.
            durationsec = numsecondsint / 1000;
            if (durationsec < 1)
                durationsec = 1;

            // The logo is the PNG saved above, cropped to a circle. Show sets the expiration time
            // relative to the moment of display, and after that Windows removes the toast from the
            // notification centre.
            new ToastContentBuilder()
               .AddText(title)
               .AddText(message)
               .AddAppLogoOverride(new Uri(DynamicallyCreatedMemberImagePath[DynamicallyCreatedMemberImagePath.Count - 1]), ToastGenericAppLogoCrop.Circle)
               .Show(toast => { toast.ExpirationTime = DateTimeOffset.Now.AddSeconds(durationsec); });

        }


    }
}
