namespace Viewpoint
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Base of IPartition, IControlWindow and IScriptWindow, and what
    /// IPartitionManager.CreateManagedWindow returns. The derived interfaces redeclare Destroy (DispId 1)
    /// and ActivateWindow (DispId 13) over these two members. Its interface id is not known here, so it
    /// is no ComImport: calls go through the derived interfaces, which carry their own ids.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IWindow
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void Destroy();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void ActivateWindow();
    }
}
