namespace Viewpoint
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Coclass interface: "new ViewpointSrv()" creates ViewpointSrvClass and hands back its
    /// IViewpointSrv.
    /// </summary>
    [ComImport, Guid("4458DD93-B304-11D3-959E-00C04F5B51AA"), CoClass(typeof(ViewpointSrvClass))]
    public interface ViewpointSrv : IViewpointSrv
    {
    }

    /// <summary>
    /// Coclass interface: "new ViewpointSrv3()" creates ViewpointSrv3Class and hands back its
    /// IViewpointSrv3 with the _IViewpointSrv3Events events.
    /// </summary>
    [ComImport, Guid("41D74008-1969-4488-B267-35BE63D7047E"), CoClass(typeof(ViewpointSrv3Class))]
    public interface ViewpointSrv3 : IViewpointSrv3, _IViewpointSrv3Events_Event
    {
    }
}
