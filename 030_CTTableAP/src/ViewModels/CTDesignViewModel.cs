/*
 * Holds the design-time settings for a CT table: nine show/hide flags that choose which CT image
 * properties appear. CTDesignDetails keeps three copies of the flags. CTVM holds the live flags
 * and is the design view's DataContext. CTVMKeep holds the last saved copy. m_Data holds a plain
 * CTDetails snapshot. The host reads and writes the flags through Data. SaveChanges copies CTVM
 * into CTVMKeep, and DiscardChanges copies them back. When every flag is false, SetDefaults is
 * applied instead, so an empty or fresh configuration becomes the default selection.
 */
using System;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using CTTableAP.Views;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.Types;
using static CTTableAP.ViewModels.CTDesignViewModel;
using System.ComponentModel;
using System.Security.Policy;
using System.IO;
using System.Reflection;

namespace CTTableAP.ViewModels
{
    /// <summary>
    /// Serves only as a container for the nested types; an instance of it holds no state.
    /// </summary>
    public class CTDesignViewModel
    {
        public CTDesignViewModel()
        {

        }

        /// <summary>
        /// Bindable flag set behind the design view; each flag setter raises PropertyChanged with
        /// the flag's name, so code assignments such as those in SetDefaults and DiscardChanges
        /// reach the bound view.
        /// </summary>
        public class CTViewModel : INotifyPropertyChanged
        {
            public event PropertyChangedEventHandler PropertyChanged;

            public void OnPropertyChanged(string v)
            {
                // The event is null while nothing has subscribed, and raising is then skipped.
                if (PropertyChanged != null)
                {
                    PropertyChanged(this, new PropertyChangedEventArgs(v));
                }
            }
            private bool _bShowId;

            public bool bShowId
            {

                get { return _bShowId; }
                set
                {
                    _bShowId = value;
                    OnPropertyChanged("bShowId");
                }
            }
            private int myVar;

            /// <summary>
            /// Unlike the flags, this value raises no change notification.
            /// </summary>
            public int MyProperty
            {
                get { return myVar; }
                set { myVar = value; }
            }

            private bool _bShowName;

            public bool bShowName
            {
                get { return _bShowName; }
                set
                {
                    _bShowName = value;
                    OnPropertyChanged("bShowName");
                }
            }

            private bool _bShowDescription;

            public bool bShowDescription
            {
                get { return _bShowDescription; }
                set
                {
                    _bShowDescription = value;
                    OnPropertyChanged("bShowDescription");
                }
            }

            private bool _bShowSeriesId;

            public bool bShowSeriesId
            {
                get { return _bShowSeriesId; }
                set
                {
                    _bShowSeriesId = value;
                    OnPropertyChanged("bShowSeriesId");
                }
            }

            private bool _bShowImageType;

            public bool bShowImageType
            {
                get { return _bShowImageType; }
                set
                {
                    _bShowImageType = value;
                    OnPropertyChanged("bShowImageType");
                }
            }
            private bool _bShowAcquisitionDateTime;

            public bool bShowAcquisitionDateTime
            {
                get { return _bShowAcquisitionDateTime; }
                set
                {
                    _bShowAcquisitionDateTime = value;
                    OnPropertyChanged("bShowAcquisitionDateTime");
                }
            }

            private bool _bShowNumberOfSlices;

            public bool bShowNumberOfSlices
            {
                get { return _bShowNumberOfSlices; }
                set { _bShowNumberOfSlices = value; 
                    OnPropertyChanged("bShowNumberOfSlices"); }
            }

            public string LogoPath
            {
                // Rebuilt on each read from the executing assembly's directory, a Resources
                // subfolder and a PNG file name; whether the file exists is not checked here.
                get { return (Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "Resources", "OBDAVIA LOGO White.png")); }
            }

            private bool _bShowSliceResolution;

            public bool bShowSliceResolution
            {
                get { return _bShowSliceResolution; }
                set
                {
                    _bShowSliceResolution = value;
                    OnPropertyChanged("bShowSliceResolution");
                }
            }
            private bool _bShowSliceSize;

            public bool bShowSliceSize
            {
                get { return _bShowSliceSize; }
                set 
                { _bShowSliceSize = value;
                    OnPropertyChanged("bShowSliceSize");
                }
            }

            public CTViewModel()
            {

            }

            /// <summary>
            /// Turns on Id, Name, image type, acquisition date and number of slices, and turns off
            /// description, series Id, slice resolution and slice size; each assignment goes
            /// through a setter and raises PropertyChanged.
            /// </summary>
            public void SetDefaults()
            {
                bShowId = true;
                bShowDescription = false;
                bShowAcquisitionDateTime = true;
                bShowNumberOfSlices = true;
                bShowSliceResolution = false ;
                bShowSliceSize = false;
                bShowImageType = true;
                bShowName = true;
                bShowSeriesId = false;
            }
        }

        /// <summary>
        /// Plain copy of the nine flags with no change notification; it is the object Data hands
        /// out and takes in. A new instance has every flag false, which View and the Data setter
        /// treat as no selection and replace with defaults.
        /// </summary>
        public class CTDetails
        {
            public bool bShowId { get; set; }
            public bool bShowName { get; set; }
            public bool bShowDescription { get; set; }
            public bool bShowSeriesId { get; set; }
            public bool bShowImageType { get; set; }
            public bool bShowAcquisitionDateTime { get; set;}
            public bool bShowNumberOfSlices { get; set; }
            public bool bShowSliceResolution { get; set; }
            public bool bShowSliceSize { get; set; }
            public CTDetails()
            {

            }
        }

        /// <summary>
        /// Connects the flags to the host's design-time interface: CTVM is the edited state,
        /// CTVMKeep the last saved state and m_Data the snapshot returned by Data.
        /// </summary>
        public class CTDesignDetails : IDesignTimeDetails
        {
            /// <summary>
            /// Created on the first View read and reused afterwards.
            /// </summary>
            public CTDesignView m_view { get; set; }
            public CTViewModel CTVM = new CTViewModel();
            public CTViewModel CTVMKeep = new CTViewModel(); //used for discard changes if enabled

            /// <summary>
            /// Updated from CTVM only when Data is read, so between reads it can differ from CTVM.
            /// </summary>
            public CTDetails m_Data = new CTDetails();

            public UserControl View
            {
                get
                {
                    // m_Data starts with every flag false, so on a fresh instance this applies the
                    // defaults to CTVM; once Data has been read with any flag on, CTVM is left
                    // alone.
                    if (!(m_Data.bShowId) && !(m_Data.bShowName) && !(m_Data.bShowDescription) && 
                        !(m_Data.bShowSeriesId) && !(m_Data.bShowImageType) && !(m_Data.bShowAcquisitionDateTime) && 
                        !(m_Data.bShowNumberOfSlices) && !(m_Data.bShowSliceResolution) && !(m_Data.bShowSliceSize))
                    {
                        CTVM.SetDefaults();
                    }

                    if (m_view == null)
                    {
                        // Built once with CTVM as its DataContext; later reads return the same
                        // control with the same DataContext.
                        m_view = new CTDesignView { DataContext = CTVM };
                    }

                    return m_view;
                }
            }

            public object Data
            {
                get
                {
                    // Recreates the snapshot if m_Data has been set to null, since the flags are
                    // copied into it below.
                    if (m_Data == null)
                    {
                        m_Data = new CTDetails();
                    }

                    // Copies the live flags into the same m_Data instance on every read, so a
                    // caller holding an earlier returned object sees it change on the next read.
                    m_Data.bShowId = CTVM.bShowId;
                    m_Data.bShowName = CTVM.bShowName;
                    m_Data.bShowDescription = CTVM.bShowDescription;
                    m_Data.bShowSeriesId = CTVM.bShowSeriesId;
                    m_Data.bShowImageType = CTVM.bShowImageType;
                    m_Data.bShowAcquisitionDateTime = CTVM.bShowAcquisitionDateTime;
                    m_Data.bShowNumberOfSlices = CTVM.bShowNumberOfSlices;
                    m_Data.bShowSliceResolution = CTVM.bShowSliceResolution;
                    m_Data.bShowSliceSize = CTVM.bShowSliceSize;

                    return m_Data;
                }
                set
                {
                    CTDetails cTDetails = value as CTDetails;
                    // When every incoming flag is false, CTVM gets the defaults and the setter
                    // returns before SaveChanges, so CTVMKeep and m_Data keep their earlier
                    // values.
                    if (!(cTDetails.bShowId) && !(cTDetails.bShowName) && !(cTDetails.bShowDescription) &&
                        !(cTDetails.bShowSeriesId) && !(cTDetails.bShowImageType) && !(cTDetails.bShowAcquisitionDateTime) &&
                        !(cTDetails.bShowNumberOfSlices) && !(cTDetails.bShowSliceResolution) && !(cTDetails.bShowSliceSize))
                    {
                        CTVM.SetDefaults();
                        return;
                    }
                    // The setter also refreshes m_Data and CTVMKeep, so View and a discard before
                    // any save keep the loaded flags.
                    CTVM.bShowId = cTDetails.bShowId;
                    CTVM.bShowName = cTDetails.bShowName;
                    CTVM.bShowDescription = cTDetails.bShowDescription;
                    CTVM.bShowSeriesId = cTDetails.bShowSeriesId;
                    CTVM.bShowImageType = cTDetails.bShowImageType;
                    CTVM.bShowAcquisitionDateTime = cTDetails.bShowAcquisitionDateTime;
                    CTVM.bShowNumberOfSlices = cTDetails.bShowNumberOfSlices;
                    CTVM.bShowSliceResolution = cTDetails.bShowSliceResolution;
                    CTVM.bShowSliceSize = cTDetails.bShowSliceSize;
                    // The getter writes into m_Data and returns that same instance, so this
                    // assignment keeps the instance and leaves it matching CTVM.
                    m_Data = (CTDetails)Data;
                    SaveChanges();

                }
            }

            /// <summary>
            /// Reports CTDetails as the type of object that Data exchanges.
            /// </summary>
            public Type DataType
            {
                get
                {
                    return typeof(CTDetails);
                }
            }

            public Type[] IncomingType
            {
                get;
                set;
            }

            public DoseValue.DoseUnit EclipseDoseUnit
            {
                get;
                set;
            }

            public bool IsContentValid
            {
                // True when at least one flag in CTVM is on; for example, clearing all nine gives
                // false, while turning on Id alone gives true.
                get => (CTVM.bShowId || CTVM.bShowName || CTVM.bShowDescription ||
                        CTVM.bShowSeriesId || CTVM.bShowImageType || CTVM.bShowAcquisitionDateTime ||
                        CTVM.bShowNumberOfSlices || CTVM.bShowSliceResolution || CTVM.bShowSliceSize);
            }

            /// <summary>
            /// Copies the saved flags back into CTVM through its setters, so each raises
            /// PropertyChanged and the bound view shows the restored values. Before any SaveChanges
            /// or Data assignment, CTVMKeep has every flag false, so this clears all nine.
            /// </summary>
            public void DiscardChanges()
            {
                CTVM.bShowId = CTVMKeep.bShowId;
                CTVM.bShowName = CTVMKeep.bShowName;
                CTVM.bShowDescription = CTVMKeep.bShowDescription;
                CTVM.bShowSeriesId = CTVMKeep.bShowSeriesId ;
                CTVM.bShowImageType = CTVMKeep.bShowImageType;
                CTVM.bShowAcquisitionDateTime = CTVMKeep.bShowAcquisitionDateTime;
                CTVM.bShowNumberOfSlices = CTVMKeep.bShowNumberOfSlices;
                CTVM.bShowSliceResolution = CTVMKeep.bShowSliceResolution;
                CTVM.bShowSliceSize= CTVMKeep.bShowSliceSize;
            }

            /// <summary>
            /// Copies CTVM into CTVMKeep, which makes the current flags the state that
            /// DiscardChanges returns to; m_Data is not touched.
            /// </summary>
            public void SaveChanges()
            {
                CTVMKeep.bShowId = CTVM.bShowId;
                CTVMKeep.bShowName = CTVM.bShowName;
                CTVMKeep.bShowDescription = CTVM.bShowDescription;
                CTVMKeep.bShowSeriesId = CTVM.bShowSeriesId;
                CTVMKeep.bShowImageType = CTVM.bShowImageType;
                CTVMKeep.bShowAcquisitionDateTime = CTVM.bShowAcquisitionDateTime;
                CTVMKeep.bShowNumberOfSlices = CTVM.bShowNumberOfSlices;
                CTVMKeep.bShowSliceResolution = CTVM.bShowSliceResolution;
                CTVMKeep.bShowSliceSize = CTVM.bShowSliceSize;
            }
        }
    }
}
