/*
 * Pairs an image path with the inherited position; the constructor sets ImagePath once, and the
 * setter can replace it later.
 */
namespace DeviceGraphics.ViewModel
{
    public class PictureItemViewModel : BaseItemViewModel
    {
        private string imgPath;
        private string text;

        /// <summary>
        /// x and y go straight to the base Position; TankPictureViewModel passes pack URIs pointing
        /// into the DeviceGraphics assembly's resources.
        /// </summary>
        public PictureItemViewModel(string imgPath, double x, double y) : base(x, y)
        {
            ImagePath = imgPath;            
        }

        public string ImagePath
        {
            get
            {
                return imgPath;
            }
            set
            {
                SetProperty(ref imgPath, value);

                RaisePropertyChanged("ItemImage");
            }
        }

        public string Text
        {
            get
            {
                return text;
            }
            set
            {
                SetProperty(ref text, value);
            }
        }
    }

    public enum eArrowType 
    {
        LeftArrow, 
        RightArrow,
        UpArrow,
        DownArrow
    }
}
