/*
 * Declares two COM interfaces that the .NET runtime binds to native objects through runtime
 * callable wrappers. Managed code can then call resource-symbol lookups and a screen-buffer
 * connection without writing its own marshalling. Late-bound callers find each member by its
 * dispatch id. Early-bound calls go through the vtable, so the order of members here, including
 * property accessors, must match the native interface exactly. Strings cross as BSTRs and
 * coordinates, lengths and flags as integers, and the screen buffer can hand back another
 * IScreenBuffer and an ICommandMap.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace Viewpoint
{
    #pragma warning disable 1591

    /// <summary>
    /// With ComImport and no InterfaceType attribute the runtime treats this interface as dual.
    /// TypeLibType 4160 combines the dispatchable and dual type-library flags. The Guid must equal
    /// the native interface id, or casting the wrapper to this interface fails with
    /// InvalidCastException.
    /// </summary>
    [ComImport()]
    [TypeLibType(4160)]
    [Guid("9597C7E2-B183-11D3-AB93-00C04F5B515A")]
    public interface IResourceIDsObj
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Initialize([In, MarshalAs(UnmanagedType.BStr)] string ResourcePath);
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Load([In, MarshalAs(UnmanagedType.BStr)] string ResourceIncludeFile);
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetNumericValue([In, MarshalAs(UnmanagedType.BStr)] string SymbolicValue);
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSymbolicValue([In] int nNumericValue);
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LoadString([In] uint nResourceID, [In] int bFirstLineOnly);
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetDebugFlag([In] int bDebug);
    }
    /// <summary>
    /// TypeLibType 4288 adds the non-extensible flag to the dispatchable and dual flags used on
    /// IResourceIDsObj.
    /// </summary>
    [ComImport()]
    [TypeLibType(4288)]
    [Guid("BC6ADEBA-EE7C-40E2-AC86-3136D0C9CC18")]
    public interface IScreenBuffer
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutSpecialChar([In, MarshalAs(UnmanagedType.BStr)] string charName);
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSpecialChar([In, MarshalAs(UnmanagedType.BStr)] string charName);
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutBuffer([In, MarshalAs(UnmanagedType.BStr)] string buffer);
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBufferStream([In] int x, [In] int y, [In] int length);
        /// <summary>
        /// Takes two corner pairs rather than a start point and a length, as GetBufferStream does.
        /// GetLengthFromCoords further down takes the same four values and returns an int.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBufferBlock([In] int start_x, [In] int start_y, [In] int end_x, [In] int end_y);
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBufferRow([In] int row);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Transmit();
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string MakeEntry([In, MarshalAs(UnmanagedType.BStr)] string format);
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Open([MarshalAs(UnmanagedType.BStr)] string connection);
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Close();
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutHighlightBlock([In] int start_x, [In] int start_y, [In] int end_x, [In] int end_y);
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutHighlightStream([In] int start_x, [In] int start_y, [In] int length);
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBufferHighlighted();
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Clear();
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBufferColumn([In] int column);
        /// <summary>
        /// MarshalAs Interface returns the result as an IScreenBuffer pointer rather than a generic
        /// IDispatch or VARIANT, so it can be used early-bound straight away.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IScreenBuffer Clone();
        /// <summary>
        /// A read-only property still takes one vtable slot, for its getter, at the point where it
        /// is declared, between Clone and columns.
        /// </summary>
        [DispId(17)]
        int rows {
            [DispId(17)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(18)]
        int columns {
            [DispId(18)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// A bool return on a COM interface method is marshalled as VARIANT_BOOL by default, where
        /// the native true is -1; the marshaller maps any nonzero value to true.
        /// </summary>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsOpen();
        /// <summary>
        /// The character goes in as a 16-bit short here, but GetCursorInfo returns it as a signed
        /// byte.
        /// </summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutChar([In] short charVal);
        [DispId(21)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void FunctionKey([In] int key_number, [In] bool shift_state, [In] bool control_state, [In] bool alt_state);
        [DispId(22)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsCharHighlighted([In] int x, [In] int y);
        [DispId(23)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RedirectResponse([In] int partition);
        /// <summary>
        /// A property with both accessors takes two consecutive vtable slots, getter first and then
        /// setter. get_prevHighlightMode further down is a plain method, not an accessor of any
        /// property here.
        /// </summary>
        [DispId(24)]
        int highlightMode {
            [DispId(24)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(24)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }
        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        short GetChar([In] int x, [In] int y);
        [DispId(26)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBufferAll();
        [DispId(27)]
        ushort connectionStatus {
            [DispId(27)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(28)]
        string lastReceive {
            [DispId(28)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(29)]
        string lastTransmit {
            [DispId(29)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        /// <summary>
        /// Both cursorPosition and highlight are typed object but marshalled as IDispatch. A value
        /// read back can therefore only be used through late binding, and a value assigned must be
        /// exposable to COM as IDispatch.
        /// </summary>
        [DispId(30)]
        object cursorPosition {
            [DispId(30)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(30)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }
        [DispId(31)]
        object highlight {
            [DispId(31)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
            [DispId(31)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.IDispatch)]
            set;
        }
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void MakeHiddenEntry([In, MarshalAs(UnmanagedType.BStr)] string buffer);
        /// <summary>
        /// MarshalAs Struct on an object parameter sends the value as a VARIANT, so the native side
        /// receives whatever VARIANT type the managed value maps to, such as a BSTR for a string.
        /// </summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ExecXMLCommand([In, MarshalAs(UnmanagedType.Struct)] object command);
        [DispId(34)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ExecCommand([In, MarshalAs(UnmanagedType.BStr)] string command);
        [DispId(35)]
        string connectionName {
            [DispId(35)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(35)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(36)]
        string commandMap {
            [DispId(36)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(36)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(37)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Activate([In] int partition);
        /// <summary>
        /// These members carry dispatch ids far outside the 1 to 39 run used elsewhere. KeyPress
        /// and CharPress each take two unsigned 32-bit values named wparam and lparam and report a
        /// bool result.
        /// </summary>
        [DispId(1610743850)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool KeyPress([In] uint wparam, [In] uint lparam);
        [DispId(1610743851)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool CharPress([In] uint wparam, [In] uint lparam);
        [DispId(1610743852)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PutCursorPositionEx([In] int x, [In] int y);
        /// <summary>
        /// The native side writes all three out parameters, so callers must supply a variable for
        /// each. The character arrives as a signed byte, so codes above 127 read as negative
        /// values.
        /// </summary>
        [DispId(1610743853)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetCursorInfo(out int x, out int y, out sbyte charVal);
        [DispId(1610743854)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetLengthFromCoords([In] int startX, [In] int startY, [In] int endX, [In] int endY);
        [DispId(1610743855)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int get_prevHighlightMode();
        [DispId(1610743856)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ICommandMap GetCommandMap();
        /// <summary>
        /// ref int marshals as a pointer to an int that the native side can read and overwrite, and
        /// the caller sees the changed value after the call.
        /// </summary>
        [DispId(1610743857)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void HandleRedirect([In] ref int pResponse);
        /// <summary>
        /// DispId 38 continues the 1 to 37 sequence even though this property comes after the
        /// large-id methods. Late binding goes by id, while early binding goes by this position in
        /// the declaration.
        /// </summary>
        [DispId(38)]
        bool keyboardLocked {
            [DispId(38)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// ResetKeyboard occupies the last vtable slot. Anything that moves it, or places a member
        /// before it, shifts the slots of every member after that point.
        /// </summary>
        [DispId(39)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ResetKeyboard();
    }

    #pragma warning restore 1591
}
