/*
 * Shows a custom message box. The constructor stores text, caption, button set and icon, and
 * Window_Loaded turns them into the title, the message, a resource image and up to three buttons.
 * Button1 takes the only or negative role and Button2 and Button3 the others. Each click handler
 * maps the pressed button back to a MessageBoxResult according to m_iButton. Every button closes
 * with DialogResult true, so callers must read result to learn the answer. m_iDefButton is not set
 * by the constructor; assign it before the window loads to choose the focused button.
 */
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace belneNo
{
    public partial class WindowMsg
    {
        /// <summary>
        /// Stays at its default, MessageBoxResult.None, if the window closes without any button
        /// handler running, for example from the title bar.
        /// </summary>
        private MessageBoxResult _result;
        public MessageBoxResult result => _result;
        public MessageBoxButton m_iButton;
        public MessageBoxImage m_iIcon;
        public string m_strMsg = "";
        public string m_strTitle = "";
        /// <summary>
        /// Ignored for OK, where Button1 is always focused; for other sets, a value matching none
        /// of their buttons leaves focus unset by this code.
        /// </summary>
        public MessageBoxResult m_iDefButton;

        public WindowMsg( string text, string caption, MessageBoxButton button, MessageBoxImage icon )
        {
            InitializeComponent();

            m_strMsg = text;
            m_strTitle = caption;
            m_iButton = button;
            m_iIcon = icon;
        }
 
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            Title = m_strTitle;
            msg.Text = m_strMsg;
            System.Drawing.Bitmap imgFile=null;
            // Hand and Stop share Error's value and take its case, as Asterisk does Information's
            // and Exclamation does Warning's; None and unmatched values show no image.
            switch( m_iIcon )
            {
            case System.Windows.MessageBoxImage.Error:
                imgFile = Properties.Resources.imgStatus3b;
                break;
            case System.Windows.MessageBoxImage.Information:
                imgFile = Properties.Resources.imgStatus5b;
                break;
            case System.Windows.MessageBoxImage.None:
                imgFile = null;
                break;
            case System.Windows.MessageBoxImage.Question:
                imgFile = Properties.Resources.imgStatus4b;
                break;
            case System.Windows.MessageBoxImage.Warning:
                imgFile = Properties.Resources.imgStatus6b;
                break;
            default:
                imgFile = null;
                break;
            }
            // The converted BitmapSource holds its own decoded pixels, so the GDI+ bitmap can be
            // disposed at once; if conversion fails, img stays empty.
            if (imgFile != null)
            {
                img.Source = CreateBitmapSourceFromBitmap(imgFile);
                imgFile.Dispose();
            }

            // Escape triggers the IsCancel button, Button1 in every set but OK, and Enter the
            // IsDefault one, the last visible button.
            switch( m_iButton )
            {
            case MessageBoxButton.OK:
                Button1.Visibility = Visibility.Visible;
                Button1.Content="OK";
                Button1.IsDefault=true;

                Button2.Visibility = Visibility.Collapsed;
                Button3.Visibility = Visibility.Collapsed;
                Button1.Focus();

                break;
            case  MessageBoxButton.OKCancel:
                Button1.Visibility = Visibility.Visible;
                Button1.Content="キャンセル";
                Button1.IsCancel=true;

                Button2.Visibility = Visibility.Visible;
                Button2.Content="OK";
                Button2.IsDefault=true;

                Button3.Visibility = Visibility.Collapsed;  //非表示
                Button3.Content = ""; //非表示

                // Focus follows m_iDefButton, not IsDefault: with Cancel as m_iDefButton, Button1
                // is focused although Button2 is the Enter default.
                if( m_iDefButton==MessageBoxResult.OK)
                {
                    Button2.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.Cancel)
                {
                    Button1.Focus();
                }

                break;

            case MessageBoxButton.YesNo:

                Button1.Visibility = Visibility.Visible;
                Button1.Content="いいえ";
                Button1.IsCancel=true;

                Button2.Visibility = Visibility.Visible;
                Button2.Content="はい";
                Button2.IsDefault=true;

                Button3.Visibility = Visibility.Collapsed;  //非表示
                Button3.Content="";     //非表示

                if( m_iDefButton==MessageBoxResult.Yes)
                {
                    Button2.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.No)
                {
                    Button1.Focus();
                }
                break;

            case MessageBoxButton.YesNoCancel:
                Button1.Visibility = Visibility.Visible;
                Button1.Content="キャンセル";
                Button1.IsCancel=true;

                Button2.Visibility = Visibility.Visible;
                // In the three-button layout Button2, labelled No, is neither IsDefault nor
                // IsCancel, so only a click or focus reaches it.
                Button2.Content="いいえ";

                Button3.Visibility = Visibility.Visible;
                Button3.Content="はい";
                Button3.IsDefault=true;

                if( m_iDefButton==MessageBoxResult.Yes)
                {
                    Button3.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.No)
                {
                    Button2.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.Cancel)
                {
                    Button1.Focus();
                }
                break;

            }


        }

        /// <summary>
        /// Button1 maps to OK when it is the only button, otherwise to Cancel or No.
        /// </summary>
        private void OnButton1(object sender, System.Windows.RoutedEventArgs e)
        {
            switch( m_iButton )
            {
            case MessageBoxButton.OK:
                _result = MessageBoxResult.OK;
                break;
            case  MessageBoxButton.OKCancel:
                _result = MessageBoxResult.Cancel;
                break;
            case MessageBoxButton.YesNo:
                _result = MessageBoxResult.No;
                break;
            case MessageBoxButton.YesNoCancel:
                _result = MessageBoxResult.Cancel;
                break;
            }

            DialogResult = true;
            this.Close();
        }

        private void OnButton2(object sender, System.Windows.RoutedEventArgs e)
        {
        
            // There is no OK case because Button2 is collapsed in that layout; an unmatched set
            // leaves _result unchanged.
            switch( m_iButton )
            {
            case MessageBoxButton.OKCancel:
                _result = MessageBoxResult.OK;
                break;
            case MessageBoxButton.YesNo:
                _result = MessageBoxResult.Yes;
                break;
            case MessageBoxButton.YesNoCancel:
                _result = MessageBoxResult.No;
                break;
            }

            DialogResult = true;
            this.Close();
        }

        private void OnButton3(System.Object sender, System.Windows.RoutedEventArgs e)
        {
            // Button3 is visible only for YesNoCancel, the one set it maps.
            switch( m_iButton )
            {
            case MessageBoxButton.YesNoCancel:
                _result = MessageBoxResult.Yes;
                break;
            }

            DialogResult = true;
            this.Close();
    }



        /// <summary>
        /// 渡されたBitmapオブジェクトを、BitmapSourceオブジェクトに変換し、
        /// 他のスレッドで参照できるようにFreeze()して返す。
        /// </summary>
        /// <param name="bitmap">Bitmapオブジェクト</param>
        /// <returns>BitmapSourceオブジェクト</returns>
        private BitmapSource CreateBitmapSourceFromBitmap(System.Drawing.Bitmap bitmap)
        {
            // Window_Loaded checks for null before calling, and failures during conversion also
            // return null instead of throwing.
            if (bitmap == null)
            {
                return null;
            }

            using (var ms = new MemoryStream())
            {
                try
                {
                    // The bitmap is round-tripped through PNG in memory. OnLoad makes the decoder
                    // read all pixels before the using block disposes the stream. Single throws
                    // unless there is exactly one frame, and the catch then returns null.
                    bitmap.Save(ms, ImageFormat.Png);
                    ms.Seek(0, SeekOrigin.Begin);
                    BitmapDecoder decoder = BitmapDecoder.Create(ms, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad);
                    WriteableBitmap source = new WriteableBitmap(decoder.Frames.Single());
                    source.Freeze();

                    return source;
                }
                catch (Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Applies the same mapping from m_iDefButton to a focused button as Window_Loaded, after
        /// the content is rendered; keep both in step when the button layout changes.
        /// </summary>
        private void Window_ContentRendered(System.Object sender, System.EventArgs e)
        {
            switch( m_iButton )
            {
            case MessageBoxButton.OK:
                Button1.Focus();
                break;
            case  MessageBoxButton.OKCancel:
                if( m_iDefButton==MessageBoxResult.OK)
                {
                    Button2.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.Cancel)
                {
                    Button1.Focus();
                }
                break;
            case MessageBoxButton.YesNo:
                if( m_iDefButton==MessageBoxResult.Yes)
                {
                    Button2.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.No)
                {
                    Button1.Focus();
                }
                break;
            case MessageBoxButton.YesNoCancel:
                if( m_iDefButton==MessageBoxResult.Yes)
                {
                    Button3.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.No)
                {
                    Button2.Focus();
                }
                else if( m_iDefButton==MessageBoxResult.Cancel)
                {
                    Button1.Focus();
                }
                break;

            }


        }
    }
}
