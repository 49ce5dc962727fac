/*
 * Compares the linear unit, motor, gear box and limit switch the user has selected against the
 * product data currently applied, and picks an image for the controller. The constructor loads the
 * model from the service, sets the first image, then subscribes to change events on the model's
 * sub-objects. Those handlers re-run ValidateData or RefreshControllerImage. ValidateData sets
 * HasRequiredSelection and HasAppliedComponents, and its result depends on IsCantileverAxis. That
 * flag mirrors AxisApplicationType and re-runs validation through the OnPropertyChanged override.
 */
using System.Windows;
using System.Linq.Expressions;
using System.Windows.Media;
using System.ComponentModel;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

using item.FenriVo.Services;

namespace item.FenriVo.Wpf.ViewModels
{
  public class ComponentSelection : ViewModel<Models.ComponentSelection>
  {
    private bool _hasRequiredSelection;
    private bool _hasAppliedComponents;
    private bool _isCantileverAxis;
    private ImageSource _controllerImage;

    private readonly IServiceInterface _service;

    public bool HasRequiredSelection
    {
      get => _hasRequiredSelection;
      set
      {
        _hasRequiredSelection = value;
        OnPropertyChanged(() => HasRequiredSelection);
      }
    }

    public bool HasAppliedComponents
    {
      get => _hasAppliedComponents;
      set
      {
        _hasAppliedComponents = value;
        OnPropertyChanged(() => HasAppliedComponents);
      }
    }
    public bool IsCantileverAxis
    {
      get => _isCantileverAxis;
      set
      {
        // The left side reads the old value before the assignment, so the event fires only when
        // the value actually changes.
        if (_isCantileverAxis != (_isCantileverAxis = value))
        {
          OnPropertyChanged(() => IsCantileverAxis);
        }
      }
    }
    public ImageSource ControllerImage
    {
      get => _controllerImage;
      set
      {
        if (_controllerImage != (_controllerImage = value))
        {
          OnPropertyChanged(() => ControllerImage);
        }
      }
    }

    public ComponentSelection(IServiceInterface service) : base(service.GetComponentSelectionModel())
    {
      _service = service;

      // Set once up front, because the handlers below react only to later changes.
      RefreshControllerImage();

      Model.CurrentProductData.PropertyChanged += CurrentProductDataChanged;
      Model.SelectedLinearUnit.PropertyChanged += SelectedProductChanged;
      Model.SelectedMotor.PropertyChanged += SelectedProductChanged;
      Model.SelectedGearBox.PropertyChanged += SelectedProductChanged;
      Model.SelectedLimitSwitch.PropertyChanged += SelectedProductChanged;
      Model.ProdnosNotSaved.PropertyChanged += SelectedProductChanged;

      Model.TechModule.PropertyChanged += TechModuleChanged;
      Model.FsmType.PropertyChanged += TechModuleChanged;

      Model.ProductData.PropertyChanged += ControllerTypeChanged;

      Model.AxisApplicationType.PropertyChanged += AxisApplicationTypeChanged;
    }

    public void ValidateData()
    {
      // An item number of 0 means nothing is selected, so a linear unit and a motor are both
      // required. Gear box and limit switch may stay empty.
      HasRequiredSelection = Model.SelectedLinearUnit.Value > 0 && Model.SelectedMotor.Value > 0;

      // A missing applied component counts as item number 0, so an empty selection matches an
      // absent component. For example, no gear box applied and SelectedGearBox 0 passes that term.
      // The axis type must be 1 for cantilever and 0 otherwise, and unsaved product numbers make
      // the result false.
      HasAppliedComponents = (Model.CurrentProductData.LinearUnit?.ItemNumber ?? 0) == Model.SelectedLinearUnit.Value 
        && (Model.CurrentProductData.Motor?.ItemNumber ?? 0) == Model.SelectedMotor.Value 
        && (Model.CurrentProductData.GearBox?.ItemNumber ?? 0) == Model.SelectedGearBox.Value 
        && (Model.CurrentProductData.LimitSwitch?.ItemNumber ?? 0) == Model.SelectedLimitSwitch.Value
        && (IsCantileverAxis ? 1 : 0) == Model.AxisApplicationType.Value
        && !Model.ProdnosNotSaved.Value;
    }

    public void ResetToCurrentData()
    {
      // Copies the applied item numbers back into the selections, using 0 where a component is
      // absent.
      Model.SelectedLinearUnit.Value = Model.CurrentProductData.LinearUnit?.ItemNumber ?? 0;
      Model.SelectedMotor.Value = Model.CurrentProductData.Motor?.ItemNumber ?? 0;
      Model.SelectedGearBox.Value = Model.CurrentProductData.GearBox?.ItemNumber ?? 0;
      Model.SelectedLimitSwitch.Value = Model.CurrentProductData.LimitSwitch?.ItemNumber ?? 0;
    }

    private void RefreshControllerImage()
    {
      string controller = null;
      string stoSuffix = null;
      string techModuleSuffix = null;
      // Suffixes are built only when a controller is set. A value not listed here leaves its
      // suffix null, and string concatenation treats null as empty.
      if (Model.ProductData.Controller != null)
      {
        controller = $"-{Model.ProductData.Controller?.Series}";

        if (Model.FsmType.Value == 0x4810)
        {
          stoSuffix = "-STO";
        }
        if (Model.TechModule.Value == 512)
        {
          techModuleSuffix = "-PB";
        }
        if (Model.TechModule.Value == 608 || Model.TechModule.Value == 576)
        {
          techModuleSuffix = "-PN-EC";
        }
      }

      ImageSource image = null;
      if (!string.IsNullOrWhiteSpace(controller))
      {
        // Lookup falls back from the most specific key to the plain series key. Example: series X
        // with both suffixes tries Controller-X-STO-PB first, then Controller-X.
        image = (ImageSource)Application.Current.TryFindResource("Controller" + controller + stoSuffix + techModuleSuffix);
        image = image ?? (ImageSource)Application.Current.TryFindResource("Controller" + controller);
      }

      // Used when there is no controller or no key is found.
      ControllerImage = image ?? (ImageSource)Application.Current.TryFindResource("Controller-Unknown");
    }

    private void CurrentProductDataChanged(object sender, PropertyChangedEventArgs e)
    {
      ValidateData();
    }

    private void SelectedProductChanged(object sender, PropertyChangedEventArgs e)
    {
      // Only notifications that match this expression's property trigger validation. The same
      // check runs for every selection object subscribed to this handler.
      if (e.PropertyEquals(() => Model.SelectedMotor.Value))
      {
        ValidateData();
      }
    }

    private void TechModuleChanged(object sender, PropertyChangedEventArgs e)
    {
      if (e.PropertyEquals(() => Model.TechModule.Value))
      {
        RefreshControllerImage();
      }
    }

    private void ControllerTypeChanged(object sender, PropertyChangedEventArgs e)
    {
      if (e.PropertyEquals(() => Model.ProductData.Controller))
      {
        RefreshControllerImage();
      }
    }

    private void AxisApplicationTypeChanged(object sender, PropertyChangedEventArgs e)
    {
      // Only Value changes are mirrored. An AxisApplicationType of 1 means cantilever, and any
      // other value means not.
      if(e.PropertyName== nameof(Models.DataObjects.NumericalData<int>.Value))
      IsCantileverAxis = Model.AxisApplicationType.Value == 1;
    }

    protected override void OnPropertyChanged(PropertyName property)
    {
      base.OnPropertyChanged(property);
      // The base notification goes out first, so IsCantileverAxis is already reported before the
      // Has flags are recomputed.
      switch (property.Name)
      {
        case nameof(IsCantileverAxis):
          ValidateData();
          break;
      }
    }
  }
}
