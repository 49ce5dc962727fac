/*
 * Holds the design-time side of the text element: an editable, change-notifying view model for
 * text and styling, a plain TextInputDetails record handed to the runtime, and a
 * TextInputDesignTimeDetails that ties them together. The design-time details keep two view
 * models, a live one bound to the editor view and a kept copy. SaveChanges copies the live model
 * to the kept one, and DiscardChanges copies it back. Data's getter flattens the live model into a
 * TextInputDetails, turning the three alignment flags into a string. Its setter loads a record
 * into both models, so editing starts from the loaded state.
 */
using System;
using System.Linq;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Windows.Controls;
using System.Windows.Input;
using System.ComponentModel;
using System.Windows;
using TextInputAPExt.Views;
using TextInputAPExt.Handlers;
using System.IO;
using System.Reflection;

namespace TextInputAPExt.ViewModel
{
    /// <summary>
    /// Serves only as a container for the nested types and has no state of its own.
    /// </summary>
    public class TextInputDesignViewModel
    {
        public TextInputDesignViewModel()
        {
        }


        /// <summary>
        /// Editor view model; each setter except Margin raises PropertyChanged with the property
        /// name so bound controls refresh.
        /// </summary>
        public class TextInputViewModel : INotifyPropertyChanged
        {
            private int _fontSize;
            private string _fontColor;
            private int _margin;
            public event PropertyChangedEventHandler PropertyChanged;
            /// <summary>
            /// Does nothing when no handler is attached.
            /// </summary>
            public void OnPropertyChanged(string v)
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(v));
            }

            /// <summary>
            /// Resolves an image file in a Resources folder beside the executing assembly; the path
            /// is rebuilt on every read, and the file's presence is not checked.
            /// </summary>
            public string LogoPath => Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Resources", @"OBDAVIA LOGO White.png");

            public int FontSize
            {
                get { return _fontSize; }
                set { _fontSize = value; OnPropertyChanged("FontSize"); }
            }

            public string FontColor
            {
                get { return _fontColor; }
                set { _fontColor = value; OnPropertyChanged("FontColor"); }
            }

            /// <summary>
            /// Unlike the other setters, this one raises no PropertyChanged, so a bound control is
            /// not notified when code changes the margin.
            /// </summary>
            public int Margin
            {
                get { return _margin; }
                set { _margin = value; }
            }

            private bool _bBold;
            public bool bBold
            {
                get { return _bBold; }
                set { _bBold = value; OnPropertyChanged("bBold"); }
            }

            private bool _bItalic;
            public bool bItalic
            {
                get { return _bItalic; }
                set { _bItalic = value; OnPropertyChanged("bItalic"); }
            }
            private bool _bUnderline;
            public bool bUnderline
            {
                get { return _bUnderline; }
                set { _bUnderline = value; OnPropertyChanged("bUnderline"); }
            }

            /// <summary>
            /// The three alignment flags are made exclusive only by SetLeft, SetCenter and
            /// SetRight; the direct setters and SetDefaults leave the other flags as they are.
            /// </summary>
            private bool _bLeft;

            public bool bLeft
            {
                get { return _bLeft; }
                set { _bLeft = value; OnPropertyChanged("bLeft"); }
            }

            private bool _bCenter;

            public bool bCenter
            {
                get { return _bCenter; }
                set { _bCenter = value; OnPropertyChanged("bCenter"); }
            }

            private bool _bRight;

            public bool bRight
            {
                get { return _bRight; }
                set { _bRight = value; OnPropertyChanged("bRight"); }
            }

            private string _inputText;
            public string InputText
            {
                get { return _inputText; }
                set { _inputText = value; OnPropertyChanged("InputText"); }
            }

            private ICommand _setBoldCommand;
            private ICommand _setItalicCommand;
            private ICommand _setUnderlineCommand;
            private ICommand _setLeftCommand;
            private ICommand _setCenterCommand;
            private ICommand _setRightCommand;
            private ICommand _addVariableCommand;

            /// <summary>
            /// Each command is created on first read and cached, and its CanExecute is always true;
            /// the setter can replace it.
            /// </summary>
            public ICommand SetBoldCommand
            {
                get { return _setBoldCommand ?? (_setBoldCommand = new CommandHandler(() => SetBold(), true)); }
                set { _setBoldCommand = value; }
            }

            public ICommand SetItalicCommand
            {
                get { return _setItalicCommand ?? (_setItalicCommand = new CommandHandler(() => SetItalic(), true)); }
                set { _setItalicCommand = value; }
            }

            public ICommand SetUnderlineCommand
            {
                get { return _setUnderlineCommand ?? (_setUnderlineCommand = new CommandHandler(() => SetUnderline(), true)); }
                set { _setUnderlineCommand = value; }
            }

            public ICommand SetLeftCommand
            {
                get { return _setLeftCommand ?? (_setLeftCommand = new CommandHandler(() => SetLeft(), true)); }
                set { _setLeftCommand = value; }
            }

            public ICommand SetCenterCommand
            {
                get { return _setCenterCommand ?? (_setCenterCommand = new CommandHandler(() => SetCenter(), true)); }
                set { _setCenterCommand = value; }
            }

            public ICommand SetRightCommand
            {
                get { return _setRightCommand ?? (_setRightCommand = new CommandHandler(() => SetRight(), true)); }
                set { _setRightCommand = value; }
            }

            /// <summary>
            /// Passes the command parameter through to AddVariableText as the placeholder name.
            /// </summary>
            public ICommand AddVariableCommand
            {
                get { return _addVariableCommand ?? (_addVariableCommand = new CommandHandler(param => AddVariableText(param), true)); }
                set { _addVariableCommand = value; }
            }

            public TextInputViewModel()
            {
            }

            /// <summary>
            /// Toggles the flag; the property setter raises the change notification.
            /// </summary>
            public void SetBold()
            {
                if (bBold)
                    bBold = false;
                else
                    bBold = true;
            }

            public void SetItalic()
            {
                if (bItalic)
                    bItalic = false;
                else
                    bItalic = true;
            }

            public void SetUnderline()
            {
                if (bUnderline)
                    bUnderline = false;
                else
                    bUnderline = true;
            }

            /// <summary>
            /// Leaves exactly one alignment flag set.
            /// </summary>
            public void SetLeft()
            {
                bLeft = true;
                bRight = bCenter = false;

            }

            public void SetCenter()
            {
                bCenter = true;
                bLeft = bRight = false;
            }

            public void SetRight()
            {
                bRight = true;
                bCenter = bLeft = false;
            }



            /// <summary>
            /// Sets bLeft without clearing bCenter or bRight, and leaves the text and the bold,
            /// italic and underline flags unchanged.
            /// </summary>
            public void SetDefaults()
            {
                FontSize = 16;
                FontColor = "#000000";
                Margin = 20;
                bLeft = true;
            }

           

            /// <summary>
            /// Ensures a space before the new placeholder and adds one after it, so
            /// InterpretInputText sees the placeholder as a separate word: "Hello" plus PatientId
            /// gives "Hello {PatientId} ". On null or empty text the placeholder starts the string,
            /// and a null parameter gives "{} ".
            /// </summary>
            public void AddVariableText(object inputText)
            {
                if (!string.IsNullOrEmpty(InputText) && InputText.Last() != ' ')
                    InputText += " ";

                InputText += string.Format("{{{0}}} ", inputText);
            }




        }

        /// <summary>
        /// Plain record passed from design time to run time; Data's getter writes Alignment as
        /// "Left", "Center" or "Right".
        /// </summary>
        public class TextInputDetails
        {
            public int FontSize { get; set; }
            public string FontColor { get; set; }
            public int Margin { get; set; }
            public string Alignment { get; set; }

            public string InputText { get; set; }
           
            public bool bBold { get; set; }
            public bool bItalic { get; set; }
            public bool bUnderline { get; set; }

   
        }



        /// <summary>
        /// TextInputVM is the live model bound to the editor, and TextInputVMKeep holds the last
        /// saved or loaded state for DiscardChanges.
        /// </summary>
        public class TextInputDesignTimeDetails : IDesignTimeDetails
        {
            public TextInputDesignViewModel.TextInputViewModel TextInputVM = new TextInputViewModel();
            public TextInputDesignViewModel.TextInputViewModel TextInputVMKeep = new TextInputViewModel();

            public TextInputDesignView m_view { get; set; }

            public UserControl View
            {
                get
                {

                    // Defaults apply when no alignment flag is set, or when size or colour
                    // is zero or empty. All four values are then overwritten.
                    if( (TextInputVM.bLeft || TextInputVM.bCenter || TextInputVM.bRight) && 
                        (TextInputVM.FontSize != 0 && !string.IsNullOrEmpty(TextInputVM.FontColor)) )
                    {

                    }
                    else
                    {
                        TextInputVM.SetDefaults();
                    }

                    // The view is built once with TextInputVM as its data context and reused on
                    // later reads.
                    if (m_view == null)
                    {
                        m_view = new TextInputDesignView()
                        {
                           
                            DataContext = TextInputVM
                        };
                    }
                    return m_view;
                }
            }

            /// <summary>
            /// Data's getter refills and returns this same instance, so an earlier result changes
            /// when the getter runs again.
            /// </summary>
            public TextInputDetails m_data = new TextInputDetails();

            public object Data
            {
                get
                {
                    if (m_data == null)
                        m_data = new TextInputDetails();

                    m_data.InputText = TextInputVM.InputText;

                    // Left takes precedence over Center, and "Right" is written whenever neither
                    // is set, even if bRight is false: with no flags set the result is "Right".
                    m_data.Alignment = (TextInputVM.bLeft) ? "Left" : (TextInputVM.bCenter) ? "Center" : "Right";

                    m_data.FontSize = TextInputVM.FontSize;
                    m_data.Margin = TextInputVM.Margin;
                    m_data.FontColor = TextInputVM.FontColor;
                    m_data.bBold = TextInputVM.bBold;
                    m_data.bItalic = TextInputVM.bItalic;
                    m_data.bUnderline = TextInputVM.bUnderline;

                    return m_data;
                }
                set
                {
                    // Empty text with no alignment is treated as a fresh element: both models get
                    // defaults and keep their other values.
                    var val = value as TextInputDetails;
                    if (String.IsNullOrEmpty(val.InputText) && String.IsNullOrEmpty(val.Alignment))
                    {
                        TextInputVM.SetDefaults();
                        TextInputVMKeep.SetDefaults();
                    }
                    else
                    {
                        // Both models receive the same values, so a DiscardChanges right after
                        // loading returns to the loaded state.
                        TextInputVM.InputText = val.InputText;
                        TextInputVM.Margin = val.Margin;
                        TextInputVM.FontColor = val.FontColor;
                        TextInputVM.FontSize = val.FontSize;

                        TextInputVM.bBold = val.bBold;
                        TextInputVM.bItalic = val.bItalic;
                        TextInputVM.bUnderline = val.bUnderline;

                        TextInputVMKeep.InputText = val.InputText;
                        TextInputVMKeep.Margin = val.Margin;
                        TextInputVMKeep.FontColor = val.FontColor;
                        TextInputVMKeep.FontSize = val.FontSize;

                        TextInputVMKeep.bBold = val.bBold;
                        TextInputVMKeep.bItalic = val.bItalic;
                        TextInputVMKeep.bUnderline = val.bUnderline;

                        // The matching flag is set and the other two are cleared.
                        if (val.Alignment.Equals("Right"))
                        {
                            TextInputVM.SetRight();
                            TextInputVMKeep.SetRight();
                        }
                        else if (val.Alignment.Equals("Center"))
                        {
                            TextInputVM.SetCenter();
                            TextInputVMKeep.SetCenter();
                        }
                        else
                        {
                            // Any value other than exact "Right" or "Center", such as "right" or
                            // "Left", loads as left.
                            TextInputVM.SetLeft();
                            TextInputVMKeep.SetLeft();
                        }
                    }
                }
            }

            /// <summary>
            /// Names the record type that Data exchanges.
            /// </summary>
            public Type DataType => typeof(TextInputDesignViewModel.TextInputDetails);

            public Type[] IncomingType { get; set; }

            public DoseValue.DoseUnit EclipseDoseUnit { get; set; }
            /// <summary>
            /// Only a non-zero font size is checked; empty text still counts as valid, though the
            /// runtime view model then produces no message.
            /// </summary>
            public bool IsContentValid => TextInputVM.FontSize != 0;



            /// <summary>
            /// Restores every edited field, alignment flags included, from the kept copy.
            /// </summary>
            public void DiscardChanges()
            {
                TextInputVM.InputText = TextInputVMKeep.InputText;
                TextInputVM.bBold = TextInputVMKeep.bBold;
                TextInputVM.bLeft = TextInputVMKeep.bLeft;
                TextInputVM.bCenter = TextInputVMKeep.bCenter;
                TextInputVM.bItalic = TextInputVMKeep.bItalic;
                TextInputVM.bRight = TextInputVMKeep.bRight;
                TextInputVM.bUnderline = TextInputVMKeep.bUnderline;
                TextInputVM.FontColor = TextInputVMKeep.FontColor;
                TextInputVM.FontSize = TextInputVMKeep.FontSize;
                TextInputVM.Margin = TextInputVMKeep.Margin;
            }

            /// <summary>
            /// Copies the live model into the kept copy, so a later DiscardChanges returns to this
            /// state.
            /// </summary>
            public void SaveChanges()
            {
                TextInputVMKeep.InputText = TextInputVM.InputText;
                TextInputVMKeep.bBold = TextInputVM.bBold;
                TextInputVMKeep.bLeft = TextInputVM.bLeft;
                TextInputVMKeep.bCenter = TextInputVM.bCenter;
                TextInputVMKeep.bItalic = TextInputVM.bItalic;
                TextInputVMKeep.bRight = TextInputVM.bRight;
                TextInputVMKeep.bUnderline = TextInputVM.bUnderline;
                TextInputVMKeep.FontColor = TextInputVM.FontColor;
                TextInputVMKeep.FontSize = TextInputVM.FontSize;
                TextInputVMKeep.Margin = TextInputVM.Margin;

            }
        }

  

     









    }
}
