/*
 * Represents one communication device in a connection list, with a name, device type, image,
 * selection flag and connection state. Setting ConnectionStatus makes the OnPropertyChanged
 * override pick the matching shared translated text for ConnectionText. The constructor starts
 * every device as Offline, which fills ConnectionText at once.
 */
using System.Linq.Expressions;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

using item.ControllerCore;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels
{
  public class ConnectionDevice : ViewModel
  {
    /// <summary>
    /// These are static, so all devices share the same translated objects for each status.
    /// </summary>
    private static TranslatedString _translatesOfflineText = new TranslatedString("Text_ConnectionStatus_Offline");
    private static TranslatedString _translatesConnectText = new TranslatedString("Text_ConnectionStatus_EstablishConnection");
    private static TranslatedString _translatesConnectedText = new TranslatedString("Text_ConnectionStatus_Connected");

    private TranslatedString _name;
    private ComDeviceType _type;
    private object _image;
    private TranslatedString _connectionText;
    /// <summary>
    /// This flag is set on its own, and nothing here keeps it in step with ConnectionStatus.
    /// </summary>
    private bool _isConnected;
    private ComStatus _ConnectionStatus;
    private bool _IsSelected;

    public TranslatedString Name
    {
      get => _name;
      // Unlike the other properties, Name and Image raise no change notification, so bindings do
      // not see later changes to them.
      set => _name = value;
    }

    public ComDeviceType Type
    {
      get => _type;
      private set
      {
        _type = value;
        OnPropertyChanged(() => Type);
      }
    }

    public object Image
    {
      get => _image;
      set => _image = value;
    }

    public TranslatedString ConnectionText
    {
      get => _connectionText;
      set
      {
        _connectionText = value;
        OnPropertyChanged(() => ConnectionText);
      }
    }

    public bool IsConnected
    {
      get => _isConnected;
      set
      {
        _isConnected = value;
        OnPropertyChanged(() => IsConnected);
      }
    }

    public ComStatus ConnectionStatus
    {
      get => _ConnectionStatus;
      set
      {
        _ConnectionStatus = value;
        OnPropertyChanged(() => ConnectionStatus);
      }
    }

    public bool IsSelected
    {
      get => _IsSelected;
      set
      {
        _IsSelected = value;
        OnPropertyChanged(() => IsSelected);
      }
    }
    
    public ConnectionDevice(TranslatedString connectionName, ComDeviceType connectionType, object imageSource)
    {
      Name = connectionName;
      Type = connectionType;
      ConnectionStatus = ComStatus.Offline;
      Image = imageSource;
    }

    protected override void OnPropertyChanged(PropertyName property)
    {
      if (property.Equals(() => ConnectionStatus))
      {
        // A status outside these three cases leaves ConnectionText unchanged.
        switch (ConnectionStatus)
        {
          case ComStatus.Offline:
            ConnectionText = _translatesOfflineText;
            break;
          case ComStatus.Connecting:
            ConnectionText = _translatesConnectText;
            break;
          case ComStatus.Connected:
            ConnectionText = _translatesConnectedText;
            break;
        }
      }

      // The text is updated before the status notification goes out, so ConnectionStatus listeners
      // already see the new text.
      base.OnPropertyChanged(property);
    }
  }
}
