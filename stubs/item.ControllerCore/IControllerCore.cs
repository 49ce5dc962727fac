// Stands in for item.ControllerCore.IControllerCore: the object service of a connected controller.
namespace item.ControllerCore
{
    public delegate void ComObjectChangedHandler(IControllerCore sender, ComObjectValue comObject);

    public interface IControllerCore
    {
        event ComObjectChangedHandler ComObjectChanged;

        string Name { get; set; }

        ComObjectValue GetComObjectValue(ComObjectType objectId);

        T GetComObjectValue<T>(ComObjectType objectId);

        ComObjectValue GetComObjectValue(ComObjectType indexId, int index, ComObjectType objectId);

        void WriteComObject(ComObjectType objectId, object value);

        void WriteComObject(ComObjectType indexId, int index, ComObjectType objectId, object value);

        ErrorDump ReadErrorBuffer();

        void ClearErrors();
    }
}
