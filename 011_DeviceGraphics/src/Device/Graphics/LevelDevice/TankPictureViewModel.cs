/*
 * Builds the positioned images and dimension lines that make up a tank picture from three enum
 * selections plus a conversion type. The constructor and UpdatePicture turn raw integers into
 * those values, then UpdateImages and UpdateLines clear and refill the Images and Lines lists in
 * place using hard-coded coordinates. A conversion type of 27 replaces the whole drawing with a
 * short fixed set of items. UpdatePicture does its work later on the WPF dispatcher and ends by
 * calling ViewPort.Update, so the viewport must be assigned before it runs; the constructor fills
 * the lists without touching the viewport.
 */
using System.Collections.Generic;
using System.Windows;
using DeviceGraphics.ViewModel;
using HMI.UI.Utils;
using Application = System.Windows.Application;

namespace Device.Graphics.LevelDevice
{
    public class TankPictureViewModel : NotificationObject, IDevicePictureViewModel
    {
        /// <summary>
        /// Selection state read by both rebuild methods; the casts accept any int, and a value that
        /// matches no case simply adds nothing in the switches below.
        /// </summary>
        private eAntennaType antennaType;
        private eTankType tankType;
        private eDeviceType deviceType;
        private int conversionType;

        #region lables
        /// <summary>
        /// Label texts passed to LineItemViewModel; VolumeFlowLabel is used only by the
        /// conversion-flow drawing, the rest by the tank drawing.
        /// </summary>
        private const string TankHeightLabel = "C1.2";

        private const string VolumeFlowLabel = "C1.2 (max)";
        private const string StillWellLabel = "C1.3";
        private const string StillWellDiameterLabel = "C1.4";     
        private const string BlockingDistanceLabel = "C1.5";
        private const string AntenaExtensionLabel = "C1.8";
        private const string DistancePiceLabel = "C1.9";
        private const string ReferenceOffsetLabel = "C1.10";
        private const string TankBottomOffsetLabel = "C1.11";
        #endregion

        #region coordinates
        /// <summary>
        /// Coordinates used by both rebuild methods; y values grow toward the tank bottom here:
        /// BottomOfHousing 94, BottomOfFlange 117, EndOfExtension 159, BlockDistance 220,
        /// StillWellBottom 397, TankBottom 406.
        /// </summary>
        private const double TankHorizontalOffset = 45;
        private const double TankVerticalOffset = 45;
        private const double TankBottom = 406;
        private const double TankBottomOffset = 149;
        private const double Top = 22;
        private const double Bottom = 454;
        private const double LeftSideOfHorizontalLines = 20;
        private const double RigthSideOfHorizontalLines = 245;
        private const double BottomOfHousing = 94;
        private const double BottomOfFlange = 117;
        private const double EndOfExtension = 159;
        private const double BlockDistance = 220;
        private const double ReferenceOffset = 120;
        private const double StillWellBottom = 397;
        private const double RightSideOfStillWell = 113;
        private const double LeftSideOfStillWell = 93;

        private const double XOffsetForC11andC10 = 12;
        private const double CustomVerticalLineLength = 40;
        #endregion


        /// <summary>
        /// Casts the raw ints without range checks, creates the two lists once and fills them; no
        /// viewport refresh happens here because ViewPort has not been set yet.
        /// </summary>
        public TankPictureViewModel(int antennaTypeValue, int tankTypeValue, int deviceTypeValue, int conversionType)
        {
            antennaType = (eAntennaType)antennaTypeValue;
            tankType = (eTankType)tankTypeValue;
            deviceType = (eDeviceType)deviceTypeValue;
            this.conversionType = conversionType;
            Images = new List<IDrawItem>();
            Lines = new List<IDrawItem>();
            UpdateImages();
            UpdateLines();
        }

        /// <summary>
        /// Must be assigned by the owner before UpdatePicture runs, since that method calls
        /// ViewPort.Update with no null check.
        /// </summary>
        public IViewport ViewPort { get; set; }
        /// <summary>
        /// These list instances live as long as the object; rebuilds Clear and Add in place, so
        /// anyone holding the references sees new contents, but List raises no change events, and
        /// ViewPort.Update is the only refresh signal.
        /// </summary>
        public List<IDrawItem> Images { get; private set; }
        public List<IDrawItem> Lines { get; private set; }

        /// <summary>
        /// Conversion type 27 selects the flow drawing in both UpdateLines and UpdateImages; any
        /// other value, including 0, gives the tank drawing.
        /// </summary>
        private bool IsConversionFlow()
        {
            return conversionType == 27;
        }

        /// <summary>
        /// Rebuilds the dimension lines from the current selections; each LineItemViewModel fixes
        /// its label spot from its endpoints at construction, e.g. the C1.9 line from (25, 94) to
        /// (25, 117) gets its label at (25, 105.5).
        /// </summary>
        private void UpdateLines()
        {
            Lines.Clear();

            // The flow drawing returns early with three lines: a C1.2 (max) span at x 240 from the
            // flange down to 455, a C1.5 span at x 35 down to 375, and a flange marker from x 15
            // to 250.
            if (IsConversionFlow())
            {
                Lines.Add(new LineItemViewModel(240, BottomOfFlange, 240, 455, VolumeFlowLabel) { HasUpArrow = true, HasDownArrow = true });
                Lines.Add(new LineItemViewModel(35, BottomOfFlange, 35, 375, BlockingDistanceLabel) { HasDownArrow = true, HasUpArrow = true });
                Lines.Add(new LineItemViewModel(15, BottomOfFlange, 250, BottomOfFlange));
                return;
            }

            // Horizontal markers at the housing (94) and flange (117) levels bound the C1.9 span
            // added next.
            Lines.Add(new LineItemViewModel(LeftSideOfHorizontalLines, BottomOfHousing, 95, BottomOfHousing));
            Lines.Add(new LineItemViewModel(LeftSideOfHorizontalLines, BottomOfFlange, 87, BottomOfFlange));

            LineItemViewModel distanceLine = new LineItemViewModel(25, BottomOfHousing, 25, BottomOfFlange, DistancePiceLabel) { HasUpArrow = true, HasDownArrow = true };
            Lines.Add(distanceLine);

            // Only drop and metallic horn antennas get the C1.8 extension span from the flange
            // (117) to EndOfExtension (159); hygienic and lens antennas, and any unlisted value,
            // skip it, matching the antenna images in UpdateImages.
            switch (antennaType)
            {
                case eAntennaType.Drop_PTFE_DN80:
                case eAntennaType.Drop_PTFE_DN100:
                case eAntennaType.Drop_PTFE_DN150:
                case eAntennaType.Drop_PEEK_DN80:
                case eAntennaType.Drop_PEEK_DN100:
                case eAntennaType.Drop_PEEK_DN150:
                case eAntennaType.Drop_PP_DN80:
                case eAntennaType.Drop_PP_DN100:
                case eAntennaType.Drop_PP_DN150:
                case eAntennaType.Metallic_Horn_DN40:
                case eAntennaType.Metallic_Horn_DN50:
                case eAntennaType.Metallic_Horn_DN65:
                case eAntennaType.Metallic_Horn_DN80:
                case eAntennaType.Metallic_Horn_DN100:
                case eAntennaType.Metallic_Horn_DN150:
                case eAntennaType.Metallic_Horn_DN200:
                    Lines.Add(new LineItemViewModel(40, EndOfExtension, 100, EndOfExtension));
                    LineItemViewModel AntExtensionLine = new LineItemViewModel(45, BottomOfFlange, 45, EndOfExtension, AntenaExtensionLabel) { HasUpArrow = true, HasDownArrow = true };
                    Lines.Add(AntExtensionLine);
                    break;
            }
            // C1.5 runs from the flange to BlockDistance (220) on the same x 25 as C1.9 (94 to
            // 117), so the two spans stack end to end.
            Lines.Add(new LineItemViewModel(LeftSideOfHorizontalLines, BlockDistance, 75, BlockDistance));

            LineItemViewModel BlockDistanceLine = new LineItemViewModel(25, BottomOfFlange, 25, BlockDistance, BlockingDistanceLabel) { HasDownArrow = true, HasUpArrow = true };
            Lines.Add(BlockDistanceLine);  

            Lines.Add(new LineItemViewModel(ReferenceOffset, BottomOfFlange, RigthSideOfHorizontalLines, BottomOfFlange));

            // The C1.10 line is centred on the flange: x 240 + 12 = 252, y 117 - 40 = 77 to 117 +
            // 40 = 157, with + above and - below.
            LineItemViewModel ReferenceOffsetLine = new LineItemViewModel(240 + XOffsetForC11andC10, 77, 240 + XOffsetForC11andC10, 157, ReferenceOffsetLabel) { HasDownArrow = true, HasUpArrow = true, UpperText = "+", BottomText = "-" };
            Lines.Add(ReferenceOffsetLine);

            // Every non-still-well tank type shares the C1.2 height span down to TankBottom and
            // the C1.11 offset line; the still well measures C1.3 down to StillWellBottom (397)
            // instead, and an undefined tank value adds neither.
            switch (tankType)
            {
                case eTankType.Storage:
                case eTankType.Process:
                case eTankType.Agitator:
                case eTankType.FlatSurface:
                case eTankType.MediumSlope:
                case eTankType.SteepSlope:
                    LineItemViewModel heightLine = new LineItemViewModel(240, BottomOfFlange, 240, TankBottom, TankHeightLabel) { HasUpArrow = true, HasDownArrow = true };
                    Lines.Add(heightLine);

                    // Centred on TankBottom (366 to 446) with - above and + below, the opposite of
                    // the C1.10 signs.
                    LineItemViewModel tankbottomLine = new LineItemViewModel(240 + XOffsetForC11andC10, TankBottom - CustomVerticalLineLength, 240 + XOffsetForC11andC10, TankBottom + CustomVerticalLineLength, TankBottomOffsetLabel) { HasDownArrow = true, HasUpArrow = true, UpperText = "-", BottomText = "+" };
                    Lines.Add(tankbottomLine);

                    Lines.Add(new LineItemViewModel(TankBottomOffset, TankBottom, RigthSideOfHorizontalLines, TankBottom));
                    break;

                case eTankType.StillWell:
                    // For the still well the floor marker starts at the well's right wall (113)
                    // instead of at TankBottomOffset.
                    Lines.Add(new LineItemViewModel(RightSideOfStillWell, StillWellBottom, RigthSideOfHorizontalLines, StillWellBottom));

                    LineItemViewModel heighLine = new LineItemViewModel(240, BottomOfFlange, 240, StillWellBottom, StillWellLabel) { HasUpArrow = true, HasDownArrow = true };
                    Lines.Add(heighLine);

                    // Written with literals but built like the C1.11 line above: x 252 = 240 + 12,
                    // y 357 to 437 = StillWellBottom ± 40.
                    LineItemViewModel tankBottom = new LineItemViewModel(252, 357, 252, 437, TankBottomOffsetLabel) { HasUpArrow = true, HasDownArrow = true, BottomText = "+", UpperText = "-" };
                    Lines.Add(tankBottom);

                    // Ticks from y 435 to 447 at each wall (113 and 93) bound the well width; the
                    // segments at y 442 then run outward, right to 163 and left to 43, and only
                    // the left one carries the C1.4 label, whose start point lies right of its end
                    // point.
                    Lines.Add(new LineItemViewModel(RightSideOfStillWell, 435, RightSideOfStillWell, 447));
                    Lines.Add(new LineItemViewModel(LeftSideOfStillWell, 435, LeftSideOfStillWell, 447));

                    LineItemViewModel stillWellWidthRight = new LineItemViewModel(RightSideOfStillWell, 442, 163, 442) { HasLeftArrow = true };
                    Lines.Add(stillWellWidthRight);

                    LineItemViewModel stillWellWidthLeft = new LineItemViewModel(LeftSideOfStillWell, 442, 43, 442, StillWellDiameterLabel) { HasRightArrow = true };
                    Lines.Add(stillWellWidthLeft);
                    break;
            }
        }

        /// <summary>
        /// Rebuilds Images in a fixed order: the same base image at y 1 and at y 455, then fill,
        /// tank-type extras, device body, nozzle and sensor, and last the antenna; consumers
        /// receive the items in this order.
        /// </summary>
        private void UpdateImages()
        {
            Images.Clear();
            Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Boden.png", 7, 1));
            Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Boden.png", 7, 455));

            // The flow drawing adds only an arrow image and a device image after the two base
            // images and returns before any tank content.
            if (IsConversionFlow())
            {
                Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/flow_chart_left_arrow.png", 18, 375));
                Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/ow1400_device.png", 100, 81));
                return;
            }

            // Stacks 11 fill images 10 units apart upward from TankBottom: 406 - y * 10 gives 406,
            // 396, ..., 306; storage, process, agitator and still-well tanks use one image, the
            // three surface types another, and every defined tank type falls into one branch.
            for (int y = 0; y <= 10; y++)
            {
                if (tankType == eTankType.Storage || tankType == eTankType.Process ||
                    tankType == eTankType.Agitator || tankType == eTankType.StillWell)
                {
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Fluessigkeit.png", 75, TankBottom - y * 10));
                }
                else if (tankType == eTankType.MediumSlope || tankType == eTankType.SteepSlope || tankType == eTankType.FlatSurface)
                {
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/FlatSurface.png", 75, TankBottom - y * 10));
                }
            }

            // Adds a top surface image per tank type, most at y 296, just above the last fill tile
            // at 306; agitator, medium and steep slope use their own positions (286, 277, 239),
            // and agitator and still well also add a second image.
            switch (tankType)
            {
                case eTankType.Agitator:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Flüssigkeit_gerührt.png", 75, 286));
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Ruehrwerk.png", 120, 115));
                    break;
                case eTankType.FlatSurface:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/FlatSurface.png", 75, 296));
                    break;
                case eTankType.MediumSlope:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/MediumSlope.png", 75, 277));
                    break;
                case eTankType.SteepSlope:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/SteepSlope.png", 95, 239));
                    break;
                case eTankType.StillWell:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Flüssigkeit_wellig.png", 75, 296));
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Stillwerk.png", LeftSideOfStillWell, 148));
                    break;
                case eTankType.Process:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Flüssigkeit_wellig.png", 75, 296));
                    break;
                case eTankType.Storage:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Fluessigkeit.png", 75, 296));
                    break;
            }
            // The device types split into two body outlines, each a mask image followed by a body
            // at (75, 145); e.g. the first group's mask sits at 45 + 18 = 63, 45 + 97 = 142, the
            // second's at 62, 152. An undefined device value draws no body.
            switch (deviceType)
            {
                case eDeviceType.OW7400_24:
                case eDeviceType.OW7500_80:
                case eDeviceType.OW3500_80:
                case eDeviceType.OW5400_24:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Tank_Maske.png", TankHorizontalOffset + 18, TankVerticalOffset + 97));
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Tank.png", TankHorizontalOffset + 30, TankVerticalOffset + 100));
                    break;
                case eDeviceType.OW6400_24:
                case eDeviceType.OW6500_80:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/TankKonisch_Maske.png", TankHorizontalOffset + 17, TankVerticalOffset + 107));
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/TankKonisch.png", TankHorizontalOffset + 30, TankVerticalOffset + 100));
                    break;
            }

            // Nozzle at (90, 117), level with BottomOfFlange, and sensor at (88, 50) are added for
            // every tank drawing whatever the selections.
            Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Stutzen.png", TankHorizontalOffset + 45, TankVerticalOffset + 72));
            Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Sensor.png", TankHorizontalOffset + 43, TankVerticalOffset + 5));

            // Horn and drop antennas share the extension image at (101, 117) and differ only in
            // the piece at (97, 159), which matches EndOfExtension; hygienic and lens antennas
            // place one image at (88, 112) with no extension, and unlisted values add nothing.
            switch (antennaType)
            {
                case eAntennaType.Metallic_Horn_DN40:
                case eAntennaType.Metallic_Horn_DN50:
                case eAntennaType.Metallic_Horn_DN65:
                case eAntennaType.Metallic_Horn_DN80:
                case eAntennaType.Metallic_Horn_DN100:
                case eAntennaType.Metallic_Horn_DN150:
                case eAntennaType.Metallic_Horn_DN200:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Extension.png", TankHorizontalOffset + 56, TankVerticalOffset + 72));
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Horn.png", TankHorizontalOffset + 52, TankVerticalOffset + 114));
                    break;
                case eAntennaType.Drop_PP_DN80:
                case eAntennaType.Drop_PP_DN100:
                case eAntennaType.Drop_PP_DN150:
                case eAntennaType.Drop_PTFE_DN80:
                case eAntennaType.Drop_PTFE_DN100:
                case eAntennaType.Drop_PTFE_DN150:
                case eAntennaType.Drop_PEEK_DN80:
                case eAntennaType.Drop_PEEK_DN100:
                case eAntennaType.Drop_PEEK_DN150:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Extension.png", TankHorizontalOffset + 56, TankVerticalOffset + 72));
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Tropfen_ohne_Flansch.png", TankHorizontalOffset + 52, TankVerticalOffset + 114));
                    break;
                case eAntennaType.Hygienic_PEEK_DN50:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Hygienisch.png", TankHorizontalOffset + 43, TankVerticalOffset + 67));
                    break;
                case eAntennaType.Lens_25mm:
                case eAntennaType.Lens_40mm:
                case eAntennaType.Lens_70mm:
                case eAntennaType.Lens_20mm:
                    Images.Add(new PictureItemViewModel("pack://application:,,,/DeviceGraphics;component/Resources/Rund.png", TankHorizontalOffset + 43, TankVerticalOffset + 67));
                    break;
            }
        }

        /// <summary>
        /// Expects args[0] to args[2] as antenna, tank and device values and an optional int
        /// conversion type at args[3]; with only three entries the previous conversion type is
        /// kept. BeginInvoke queues the work, so this returns before anything changes, and a short
        /// array or values that are not boxed ints or int-based enums throw inside the dispatched
        /// delegate rather than at the call.
        /// </summary>
        public void UpdatePicture(params object[] args)
        {
            Application.Current.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                antennaType = (eAntennaType)args[0];
                tankType = (eTankType)args[1];
                deviceType = (eDeviceType)args[2];
                if (args.Length > 3)
                {
                    conversionType = (int)args[3];
                }
                
                // Both lists are rebuilt before ViewPort.Update so the viewport reads finished
                // contents.
                UpdateImages();
                UpdateLines();
                ViewPort.Update();
            }));
        }
    }

    /// <summary>
    /// The numbering has gaps; incoming ints are cast straight to this type, so a value such as 17
    /// matches no case and adds no antenna lines or images.
    /// </summary>
    enum eAntennaType
    {
        Hygienic_PEEK_DN50 = 4,
        Metallic_Horn_DN40 = 10,
        Metallic_Horn_DN50 = 11,
        Metallic_Horn_DN80 = 12,
        Metallic_Horn_DN100 = 13,
        Metallic_Horn_DN150 = 14,
        Metallic_Horn_DN200 = 15,
        Metallic_Horn_DN65 = 16,
        Drop_PP_DN80 = 21,
        Drop_PP_DN150 = 22,
        Drop_PTFE_DN80 = 23,
        Drop_PTFE_DN100 = 24,
        Drop_PEEK_DN80 = 25,
        Drop_PEEK_DN150 = 26,
        Drop_PP_DN100 = 30,
        Drop_PTFE_DN150 = 31,
        Drop_PEEK_DN100 = 32,
        Lens_25mm = 80,
        Lens_40mm = 81,
        Lens_70mm = 82,
        Lens_20mm = 83
    }

    /// <summary>
    /// Each of the six values falls into one of the two body groups in UpdateImages.
    /// </summary>
    enum eDeviceType
    {
        OW7400_24 = 0,
        OW7500_80 = 1,
        OW6400_24 = 2,
        OW6500_80 = 3,
        OW3500_80 = 4,
        OW5400_24 = 5
    }

    /// <summary>
    /// Every value appears in both tank-type switches; the fill loop treats FlatSurface,
    /// MediumSlope and SteepSlope alike.
    /// </summary>
    enum eTankType
    {
        Storage = 0,
        Process = 1,
        Agitator = 2,
        StillWell = 3,
        FlatSurface = 4,
        MediumSlope = 5,
        SteepSlope = 6
    }
}
