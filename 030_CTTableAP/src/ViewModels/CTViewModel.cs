/*
 * Builds the display data for one CT table. The constructor reads an image and its series into
 * display strings, and it turns each show flag from CTDetails into a row height. A shown field
 * gets a row of rowHeight and a hidden one gets 0, so the view can collapse it. All values are set
 * once in the constructor. The image and string setters raise PropertyChanged, while the height
 * properties do not.
 */
using CTTableAP.ViewModels;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using CYNOTEC.TPS.Common.Model.API;

namespace CTTableAP.ViewModels
{
    public class CTViewModel
    {
        private Image ctImage;
        private string ctId;
        private string ctName;
        private string ctDescription;
        private string ctSeriesId;
        private string ctImageType;
        private string ctAcquisitionDateTime;
        private string ctNumberOfSlices;
        private string ctSliceResolution;
        private string ctSliceSize;
        /// <summary>
        /// Height given to each row whose flag is on; rows whose flag is off get 0.
        /// </summary>
        private const int rowHeight = 30;


        public Image CtImage
        {
            get { return ctImage; }
            set
            {
                ctImage = value;
                OnPropertyChanged("CtImage");
            }
        }

        public string CtId
        {
            get { return ctId; }
            set
            {
                ctId = value;
                OnPropertyChanged("CtId");
            }
        }

        public string CtName
        {
            get { return ctName; }
            set
            {
                ctName = value;
                OnPropertyChanged("CtName");
            }
        }

        public string CtDescription
        {
            get { return ctDescription; }
            set
            {
                ctDescription = value;
                OnPropertyChanged("CtDescription");
            }
        }

        public string CtSeriesId
        {
            get { return ctSeriesId; }
            set
            {
                ctSeriesId = value;
                OnPropertyChanged("CtSeriesId");
            }
        }

        public string CtImageType
        {
            get { return ctImageType; }
            set
            {
                ctImageType = value;
                OnPropertyChanged("CtImageType");
            }
        }

        public string CtAcquisitionDateTime
        {
            get { return ctAcquisitionDateTime; }
            set
            {
                ctAcquisitionDateTime = value;
                OnPropertyChanged("CtAcquisitionDateTime");
            }
        }

        public string CtNumberOfSlices
        {
            get { return ctNumberOfSlices; }
            set
            {
                ctNumberOfSlices = value;
                OnPropertyChanged("CtNumberOfSlices");
            }
        }

        public string CtSliceResolution
        {
            get { return ctSliceResolution; }
            set
            {
                ctSliceResolution = value;
                OnPropertyChanged("CtSliceResolution");
            }
        }

        public string CtSliceSize
        {
            get { return ctSliceSize; }
            set
            {
                ctSliceSize = value;
                OnPropertyChanged("CtSliceSize");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Filled once from the CTDetails flags in the constructor; these raise no change
        /// notification.
        /// </summary>
        public int CtIdHeight
        {
        get; set; }
        public int CtNameHeight { get; set; }
        public int CtDescriptionHeight { get; set; }
        public int CtSeriesIdHeight { get; set; }
        public int CtImageTypeHeight { get; set; }
        public int CtAcquisitionDateTimeHeight { get; set; }
        public int CtNumberOfSlicesHeight { get; set; }
        public int CtSliceResolutionHeight { get; set; }
        public int CtSliceSizeHeight { get; set; }

        public CTViewModel(Image img, CTDesignViewModel.CTDetails ctDetails)
        {
            CtImage = img;
            // Id, Name and Comment are used only when longer than one character; an empty or
            // one-character value shows as "-".
            CtId = img.Id.Length > 1 ? img.Id : "-";
            CtName = img.Name.Length > 1 ? img.Name : "-";
            CtNumberOfSlices = img.ZSize.ToString();
            // A null series Id shows as "-".
            CtSeriesId = img.Series.Id ?? "-";
            // ZRes gets " mm" appended, so 2.5 gives "2.5 mm"; the next line gives "512px X 512px"
            // for a 512 by 512 image.
            CtSliceResolution = $"{img.ZRes} mm";
            CtSliceSize = $"{img.XSize}px X {img.YSize}px";
            CtDescription = img.Comment.Length > 1 ? img.Comment : "-";
            CtImageType = img.Series.Modality.ToString();
            // Takes the creation time of the first image in the same series whose ZSize is 1; if
            // there is none, the value is "-".
            CtAcquisitionDateTime = img.Series.Images.FirstOrDefault(I => I.ZSize == 1)?.CreationDateTime.ToString() ?? "-";
            // For example, bShowId true and bShowName false give CtIdHeight 30 and CtNameHeight 0.
            CtIdHeight = ctDetails.bShowId ? rowHeight : 0;
            CtNameHeight = ctDetails.bShowName ? rowHeight : 0;
            CtNumberOfSlicesHeight = ctDetails.bShowNumberOfSlices ? rowHeight : 0;
            CtSeriesIdHeight = ctDetails.bShowSeriesId ? rowHeight : 0;
            CtSliceResolutionHeight = ctDetails.bShowSliceResolution ? rowHeight : 0;
            CtSliceSizeHeight = ctDetails.bShowSliceSize ? rowHeight : 0;
            CtDescriptionHeight = ctDetails.bShowDescription ? rowHeight : 0;
            CtImageTypeHeight = ctDetails.bShowImageType ? rowHeight : 0;
            CtAcquisitionDateTimeHeight = ctDetails.bShowAcquisitionDateTime ? rowHeight : 0;



            }
        
    }
}
