/*
 * A WPF user control for picking one of eight motor positions and toggling a direction flag.
 * ChosenMotorSpot and IsLeftForward are dependency properties that bind two-way by default, so
 * values written by the click handlers flow back to a bound source. When ChosenMotorSpot changes,
 * its static callback raises PropertyChanged for all eight computed IsXxxSelected getters, which
 * have no notification of their own. The ShowMotor_ flags and ShowDirectionSelection raise
 * PropertyChanged only from their CLR setters. Bindings and XAML call SetValue directly and skip
 * those setters.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.ComponentModel;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// Interaktionslogik für ILMUControl.xaml
    /// </summary>
    public partial class ILMUControl : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// None is the default of ChosenMotorSpot and has no IsXxxSelected getter. While it is
        /// chosen, all eight getters read false.
        /// </summary>
        public enum MotorSpot
        {
            None,
            UpperLeft,
            UpperRight,
            LowerLeft,
            LowerRight,
            Left,
            Right,
            MiddleTop,
            MiddleBottom
        }

        #region ChosenMotorSpot

        /// <summary>
        /// Registered as "ChosenMotorSpot" while the field is named MotorSpotProperty. Bindings and
        /// XAML use the registered name. BindsTwoWayByDefault lets a click-driven change reach a
        /// bound source without Mode=TwoWay.
        /// </summary>
        public static DependencyProperty MotorSpotProperty =
            DependencyProperty.Register("ChosenMotorSpot",
                typeof(MotorSpot), typeof(ILMUControl),
                new FrameworkPropertyMetadata(MotorSpot.None,
                    FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    new PropertyChangedCallback(OnMotorSpotPropertyChanged)));


        /// <summary>
        /// Bindings and styles write through SetValue and bypass this wrapper. Any reaction to a
        /// change therefore has to live in OnMotorSpotPropertyChanged, not in this setter.
        /// </summary>
        public MotorSpot ChosenMotorSpot
        {
            get { return (MotorSpot)GetValue(MotorSpotProperty); }
            set { SetValue(MotorSpotProperty, value); }
        }

        #endregion
        #region IsLeftForward

        /// <summary>
        /// Defaults to true and binds two-way by default. OnIsLeftForwardChanged relays each change
        /// to INotifyPropertyChanged listeners.
        /// </summary>
        public static DependencyProperty IsLeftForwardProperty =
            DependencyProperty.Register("IsLeftForward",
                typeof(bool), typeof(ILMUControl),
                new FrameworkPropertyMetadata(true,
                    FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    new PropertyChangedCallback(OnIsLeftForwardChanged)));


        public bool IsLeftForward
        {
            get { return (bool)GetValue(IsLeftForwardProperty); }
            set { SetValue(IsLeftForwardProperty, value); }
        }

        #endregion
        #region ForwardText

        /// <summary>
        /// Uses plain PropertyMetadata with no callback, so it binds one-way by default and raises
        /// no PropertyChanged when it changes.
        /// </summary>
        public static DependencyProperty ForwardTextProperty =
            DependencyProperty.Register("ForwardText",
                typeof(string), typeof(ILMUControl),
                new PropertyMetadata("vorwärts"));


        public string ForwardText
        {
            get { return (string)GetValue(ForwardTextProperty); }
            set { SetValue(ForwardTextProperty, value); }
        }

        #endregion


        #region IsTop/IsLeft/IsBottom/IsRight

        /// <summary>
        /// These getters have no backing store and compare ChosenMotorSpot against one enum member
        /// each. Adding a spot needs an enum member, a getter here and a matching line in
        /// OnMotorSpotPropertyChanged; otherwise bound views never refresh it.
        /// </summary>
        public Boolean IsLowerLeftSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.LowerLeft; }
        }
        public Boolean IsUpperLeftSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.UpperLeft; }
        }
        public Boolean IsLowerRightSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.LowerRight; }
        }
        public Boolean IsUpperRightSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.UpperRight; }
        }
        public Boolean IsRightSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.Right; }
        }
        public Boolean IsMiddleTopSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.MiddleTop; }
        }
        public Boolean IsMiddleBottomSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.MiddleBottom; }
        }
        public Boolean IsLeftSelected
        {
            get { return this.ChosenMotorSpot == MotorSpot.Left; }
        }

        #endregion

        #region ShowMotor_xxx

        /// <summary>
        /// Every visibility flag defaults to true. The setter's PropertyChanged only fires when
        /// code assigns through this wrapper. A binding or XAML attribute sets the value through
        /// SetValue with no metadata callback, so INotifyPropertyChanged listeners hear nothing in
        /// that case.
        /// </summary>
        public static DependencyProperty ShowMotor_UpperLeftProperty =
            DependencyProperty.Register("ShowMotor_UpperLeft", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_UpperLeft
        {
            get { return (Boolean)GetValue(ShowMotor_UpperLeftProperty); }
            set
            {
                SetValue(ShowMotor_UpperLeftProperty, value);
                this.OnPropertyChanged("ShowMotor_UpperLeft");
            }
        }
        public static DependencyProperty ShowMotor_UpperRightProperty =
            DependencyProperty.Register("ShowMotor_UpperRight", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_UpperRight
        {
            get { return (Boolean)GetValue(ShowMotor_UpperRightProperty); }
            set
            {
                SetValue(ShowMotor_UpperRightProperty, value);
                this.OnPropertyChanged("ShowMotor_UpperRight");
            }
        }
        public static DependencyProperty ShowMotor_LowerLeftProperty =
            DependencyProperty.Register("ShowMotor_LowerLeft", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_LowerLeft
        {
            get { return (Boolean)GetValue(ShowMotor_LowerLeftProperty); }
            set
            {
                SetValue(ShowMotor_LowerLeftProperty, value);
                this.OnPropertyChanged("ShowMotor_LowerLeft");
            }
        }
        public static DependencyProperty ShowMotor_LowerRightProperty =
            DependencyProperty.Register("ShowMotor_LowerRight", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_LowerRight
        {
            get { return (Boolean)GetValue(ShowMotor_LowerRightProperty); }
            set
            {
                SetValue(ShowMotor_LowerRightProperty, value);
                this.OnPropertyChanged("ShowMotor_LowerRight");
            }
        }
        public static DependencyProperty ShowMotor_LeftProperty =
            DependencyProperty.Register("ShowMotor_Left", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_Left
        {
            get { return (Boolean)GetValue(ShowMotor_LeftProperty); }
            set
            {
                SetValue(ShowMotor_LeftProperty, value);
                this.OnPropertyChanged("ShowMotor_Left");
            }
        }
        public static DependencyProperty ShowMotor_RightProperty =
            DependencyProperty.Register("ShowMotor_Right", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_Right
        {
            get { return (Boolean)GetValue(ShowMotor_RightProperty); }
            set
            {
                SetValue(ShowMotor_RightProperty, value);
                this.OnPropertyChanged("ShowMotor_Right");
            }
        }
        public static DependencyProperty ShowMotor_MiddleTopProperty =
            DependencyProperty.Register("ShowMotor_MiddleTop", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_MiddleTop
        {
            get { return (Boolean)GetValue(ShowMotor_MiddleTopProperty); }
            set
            {
                SetValue(ShowMotor_MiddleTopProperty, value);
                this.OnPropertyChanged("ShowMotor_MiddleTop");
            }
        }
        public static DependencyProperty ShowMotor_MiddleBottomProperty =
            DependencyProperty.Register("ShowMotor_MiddleBottom", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        public Boolean ShowMotor_MiddleBottom
        {
            get { return (Boolean)GetValue(ShowMotor_MiddleBottomProperty); }
            set
            {
                SetValue(ShowMotor_MiddleBottomProperty, value);
                this.OnPropertyChanged("ShowMotor_MiddleBottom");
            }
        }

        #endregion
        #region ShowDirectionSelection

        public static DependencyProperty ShowDirectionSelectionProperty =
            DependencyProperty.Register("ShowDirectionSelection", typeof(Boolean), typeof(ILMUControl),
                new PropertyMetadata(true));
        /// <summary>
        /// Same pattern as the ShowMotor_ flags: defaults to true, and PropertyChanged is raised
        /// only for assignments made through this CLR setter.
        /// </summary>
        public Boolean ShowDirectionSelection
        {
            get { return (Boolean)GetValue(ShowDirectionSelectionProperty); }
            set
            {
                SetValue(ShowDirectionSelectionProperty, value);
                this.OnPropertyChanged("ShowDirectionSelection");
            }
        }

        #endregion


        #region Constructor

        /// <summary>
        /// InitializeComponent loads the markup, hooking up its named elements and event handlers,
        /// so it must run before any of the click handlers below can be reached.
        /// </summary>
        public ILMUControl()
        {
            InitializeComponent();
        }

        #endregion /Constructor


        #region OnPropertyChanged & PropertyChanged

        /// <summary>
        /// Raises PropertyChanged with the given property name. With no subscribers, the null check
        /// makes it a no-op.
        /// </summary>
        private void OnPropertyChanged(string prop)
        {
            if (PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(prop));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion
        #region OnMotorSpotPropertyChanged

        /// <summary>
        /// The dependency property system calls this after ChosenMotorSpot's effective value
        /// changes, so assigning the current value again does not run it. The property is
        /// registered on ILMUControl, so d is this control or a subclass. All eight getters are
        /// announced because a single change flips two of them: going from UpperLeft to Right turns
        /// IsUpperLeftSelected false and IsRightSelected true. ChosenMotorSpot is announced last
        /// for INotifyPropertyChanged-only listeners.
        /// </summary>
        private static void OnMotorSpotPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            ILMUControl i = d as ILMUControl;
            i.OnPropertyChanged("IsLowerLeftSelected");
            i.OnPropertyChanged("IsUpperLeftSelected");
            i.OnPropertyChanged("IsLowerRightSelected");
            i.OnPropertyChanged("IsUpperRightSelected");
            i.OnPropertyChanged("IsRightSelected");
            i.OnPropertyChanged("IsMiddleTopSelected");
            i.OnPropertyChanged("IsMiddleBottomSelected");
            i.OnPropertyChanged("IsLeftSelected");
            i.OnPropertyChanged("ChosenMotorSpot");
        }
        
        /// <summary>
        /// Only forwards the change as PropertyChanged("IsLeftForward"). The dependency property
        /// itself already notifies bindings.
        /// </summary>
        private static void OnIsLeftForwardChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            ILMUControl i = d as ILMUControl;
            i.OnPropertyChanged("IsLeftForward");
        }
        
        #endregion

        #region Button_Click

        /// <summary>
        /// Each handler assigns one fixed spot. Clicking the spot that is already chosen sets an
        /// equal value, so OnMotorSpotPropertyChanged does not run and nothing is raised.
        /// </summary>
        private void MotorLowerRight_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.LowerRight;
        }

        private void MotorUpperRight_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.UpperRight;
        }

        private void MotorLowerLeft_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.LowerLeft;
        }

        private void MotorUpperLeft_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.UpperLeft;
        }

        private void MotorRight_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.Right;
        }

        private void MotorMiddleTop_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.MiddleTop;
        }

        private void MotorMiddleBottom_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.MiddleBottom;
        }

        private void MotorLeft_Inaktiv_Click(object sender, RoutedEventArgs e)
        {
            ChosenMotorSpot = MotorSpot.Left;
        }

        /// <summary>
        /// Inverts IsLeftForward on each click, e.g. true becomes false. Because the property
        /// changes, OnIsLeftForwardChanged raises the notification and a two-way binding pushes the
        /// new value to its source.
        /// </summary>
        private void Direction_Click(object sender, RoutedEventArgs e)
        {
            this.IsLeftForward = !this.IsLeftForward;
        }

        /// <summary>
        /// Performs the same inversion as Direction_Click. It does not inspect which mouse button e
        /// reports, so any press that raises this event toggles the flag once.
        /// </summary>
        private void Direction_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            this.IsLeftForward = !this.IsLeftForward;
        }
        #endregion /Button_Click 
    }
}
