/*
 * Declares a managed view of a COM automation server's dispatch interface so .NET code can call
 * that server through late binding. Each call is routed through IDispatch by its DispId number,
 * which runs from 1 to 163 with one number per member. Strings travel as BSTRs, and numbers travel
 * as 16-bit, 32-bit or unsigned 32-bit values. No state or logic lives here: members have no
 * managed bodies and only forward to whatever COM object the caller holds that implements this
 * GUID. Each int or string the server returns reaches the caller unchanged.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Viewpoint
{
	/// <summary>
	/// Casting a COM object to this type makes the runtime query the object for this GUID, so a
	/// changed GUID makes the cast throw InvalidCastException. Because the interface is
	/// IDispatch-based, each call is sent to IDispatch::Invoke with the member's DispId, and the
	/// order of declarations has no effect. Renumbering a DispId silently calls a different server
	/// member, and renaming a method changes nothing on the server side.
	/// </summary>
	[ComImport]
	[Guid("4458DD93-B304-11D3-959E-00C04F5B51AA")]
	[TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IViewpointSrv
    {
        /// <summary>
        /// Every member repeats this pair of attributes. InternalCall marks that there is no
        /// managed body and that the runtime supplies the call, while DispId(1) is the number
        /// handed to Invoke. Both arguments are 16-bit, so values must fit in -32768..32767, and an
        /// int variable needs an explicit cast before it can be passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        int CustDlg(short Type, short Index);

        /// <summary>
        /// The call carries an empty argument list. Nothing in this declaration maps the returned
        /// int to success or failure, so its meaning is whatever the server returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        int DisplayInitialCopyData();

        /// <summary>
        /// The server allocates the returned BSTR. The marshaler copies it into a managed string
        /// and frees the BSTR, so the caller owns only the copy. A null BSTR arrives as a null
        /// string, so check it before using it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetResourcePath();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSWDIRPath();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        int RetrievePNR();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        int GetClientFile();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        int SavePNR();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        int InflightServicesSelected();

        /// <summary>
        /// Dispatch arguments are positional, and all three of these are shorts. Swapping Index and
        /// nSegmentIndex therefore still compiles but sends the values to the wrong server
        /// parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        int RemarksDlg(short Type, short Index, short nSegmentIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        int ClearFareSelection();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        int IgnoreItin();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        int IgnoreRedisplayItin();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        int FareQuote();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPNR();

        /// <summary>
        /// bShow is a 32-bit int, not a bool. A C# bool does not convert to int implicitly, so
        /// callers pass an int such as 0 or 1, and this declaration does not say which values the
        /// server treats as true.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        int ShowMDIChildWindow([MarshalAs(UnmanagedType.BStr)] string UniqueID, int bShow);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        int EditSSR(short nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        int EditOSI(short nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetStoredFare();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        int StoredFareCreateUnable();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        int AirSearchAvail();

        /// <summary>
        /// nSession is passed as a 32-bit int, and the string comes back through the same BSTR
        /// copy-and-free path as the other string getters, including null for a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetUserSON(int nSession);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        int CarAvail();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        int AirDirectSell();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(24)]
        int CarIndex();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(25)]
        int CarSell();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(26)]
        int CarDescription();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        int HotelAvail();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(28)]
        int HotelIndex();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(29)]
        int HotelSell();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(30)]
        int HotelDescription();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(31)]
        int FareDisplay();

        /// <summary>
        /// This member takes only the UniqueID string. ShowMDIChildWindow (DispId 15),
        /// OpenBrowserMDIChildWindow (67) and NavigateBrowserMDIChildWindow (111) also take a
        /// string parameter with the same name, which is passed through unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(32)]
        int CloseBrowserMDIChildWindow([MarshalAs(UnmanagedType.BStr)] string UniqueID);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(33)]
        int ManualFare();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(34)]
        int GetNumberOfSegments();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(35)]
        int GetNumberOfAirSegments();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(36)]
        int AddArnk();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(37)]
        int ItinModify();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(38)]
        int CancelSegments();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(39)]
        int CancelItinerary();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(40)]
        int RebookGeneral();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(41)]
        int AirAvailCarrierSpecific();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(42)]
        int CancelRebookDirectSell();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(43)]
        int CancelRebookFareSchedule();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(44)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPnrDispIni();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(45)]
        int QuickSeatAssignment();

        /// <summary>
        /// SeatMap and SetCurrentSegment (DispId 52) both take a single 32-bit int, so passing a
        /// value to the wrong one compiles without complaint.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(46)]
        int SeatMap(int nSeatSegment);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(47)]
        int CancelSelectedSeats();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(48)]
        int CancelAllSeats();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(49)]
        int RunScriptwriterScript([MarshalAs(UnmanagedType.BStr)] string ScriptFileName);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(50)]
        int DebugEnabled();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(51)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string DebugDirectory();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(52)]
        int SetCurrentSegment(int nCurrentSegment);

        /// <summary>
        /// The nine arguments alternate between int and string. Swapping an int with a string will
        /// not compile, but swapping two strings, for example AgencyDataType with CorpDataType,
        /// compiles and sends each string to the wrong slot. Every string goes over as its own
        /// BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(53)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetUserDefinedProfileData(
            int bAgencyData,
            [MarshalAs(UnmanagedType.BStr)] string AgencyDataType,
            int bCorpData,
            [MarshalAs(UnmanagedType.BStr)] string CorpDataType,
            int bOfficeData,
            [MarshalAs(UnmanagedType.BStr)] string OfficeDataType,
            int bTravData,
            [MarshalAs(UnmanagedType.BStr)] string TravDataType,
            int bDebugMode);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(54)]
        int DisplayMap();

        /// <summary>
        /// SalesMessagesExist (55) and GetSalesMessages (103) have identical signatures of string,
        /// string, int. Only the DispId separates them, so calling one in place of the other
        /// compiles.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(55)]
        int SalesMessagesExist([MarshalAs(UnmanagedType.BStr)] string Origin, [MarshalAs(UnmanagedType.BStr)] string Destination, int MsgType);

        /// <summary>
        /// One BSTR goes in and one comes back. The declaration imposes no structure on either
        /// string, so any format is agreed between caller and server, and the result may be null.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(56)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Action([MarshalAs(UnmanagedType.BStr)] string bstrArg);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(57)]
        int EditDelvr();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(58)]
        int ClearSelectedSegments();

        /// <summary>
        /// SetSelectedSegment, GetNumberOfSelectedSegments and GetSelectedSegment exchange plain
        /// 32-bit ints. Any valid range for nSegment or nIndex is enforced, if at all, by the
        /// server and not here.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(59)]
        int SetSelectedSegment(int nSegment);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(60)]
        int GetNumberOfSelectedSegments();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(61)]
        int GetSelectedSegment(int nIndex);

        /// <summary>
        /// All three arguments are strings, so Section, Entry and Default must be passed in that
        /// order, and the compiler cannot catch them being swapped. The result is marshaled like
        /// the other string getters.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(62)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetProfileString([MarshalAs(UnmanagedType.BStr)] string Section, [MarshalAs(UnmanagedType.BStr)] string Entry, [MarshalAs(UnmanagedType.BStr)] string Default);

        /// <summary>
        /// This has the same three-string shape as GetProfileString (62) but returns an int. The
        /// third argument here is named Value and is sent to the server instead of being used as a
        /// fallback.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(63)]
        int WriteProfileString([MarshalAs(UnmanagedType.BStr)] string Section, [MarshalAs(UnmanagedType.BStr)] string Entry, [MarshalAs(UnmanagedType.BStr)] string Value);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(64)]
        int EnhancedItineraryRemarksAreAvailable();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(65)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetEnhancedItineraryRemarks();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(66)]
        int Refresh();

        /// <summary>
        /// Three strings come first and then an int. URL, Caption and UniqueID can be swapped
        /// without a compile error, and nToolBarMode is passed as a raw 32-bit int.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(67)]
        int OpenBrowserMDIChildWindow([MarshalAs(UnmanagedType.BStr)] string URL, [MarshalAs(UnmanagedType.BStr)] string Caption, [MarshalAs(UnmanagedType.BStr)] string UniqueID, int nToolBarMode);

        /// <summary>
        /// writeToFile is an int flag. GetSignOnText (DispId 110) takes a matching int named
        /// getFromFile and returns the text as a BSTR-marshaled string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(68)]
        int SetSignOnText([MarshalAs(UnmanagedType.BStr)] string TheText, int writeToFile);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(69)]
        int ApplyCustomCheck();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(70)]
        int EditSSRs();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(71)]
        int EditOSIs();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(72)]
        int EnableServerBusy(int bEnable);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(73)]
        int DisplayStoredFareDetail();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(74)]
        int TicketinFareItemSelected();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(75)]
        int ItinDetails();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(76)]
        int InflightServicesSpecific();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(77)]
        int EditGenrmrks();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(78)]
        int SortByQualifier();

        /// <summary>
        /// FareNum is an unsigned 32-bit value. A negative int needs an explicit cast, and in an
        /// unchecked context -1 becomes 4294967295 before it reaches the server. AddFareToSelection
        /// (100) takes the same type.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(79)]
        int RemoveFareFromSelection(uint FareNum);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(80)]
        int EditCustomerID();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(81)]
        int EditNameRemark();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(82)]
        int OnFlifo();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(83)]
        int EditProfileAssociations();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(84)]
        int EditProfileAssociation(int nItemNumber);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(85)]
        int BestBuyQuote();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(86)]
        int NumStoredFaresSelected();

        /// <summary>
        /// Both arguments are 32-bit ints with nothing to tell them apart. Passing nContextID first
        /// compiles and reverses their meaning on the server side.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(87)]
        int WinHelp(int nCmd, int nContextID);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(88)]
        int ReorderSegments();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(89)]
        int StoredFareChange();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(90)]
        int StoredFareUnable();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(91)]
        int StoredFareRetain();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(92)]
        int StoredFareRetainAll();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(93)]
        int StoredFareRestore();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(94)]
        int CancelStoredFare();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(95)]
        int CancelAllStoredFares();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(96)]
        int StoredFareVerify();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(97)]
        int StoredFareVerifyAll();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(98)]
        int AddStoredFare();

        /// <summary>
        /// bWait is an int flag, handled the same way as the other b-prefixed int parameters in
        /// this interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(99)]
        int WaitCursor(int bWait);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(100)]
        int AddFareToSelection(uint FareNum);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(101)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFareSelection();

        /// <summary>
        /// The XML string is sent unchanged as one BSTR, and no parsing or validation happens on
        /// the managed side. MsgType has the same int type as in SalesMessagesExist and
        /// GetSalesMessages.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(102)]
        int AddSalesMessages([MarshalAs(UnmanagedType.BStr)] string XML, int MsgType);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(103)]
        int GetSalesMessages([MarshalAs(UnmanagedType.BStr)] string Origin, [MarshalAs(UnmanagedType.BStr)] string Destination, int MsgType);
        /// <summary>
        /// Origin and Destination come first, followed by three int flags. Their order, bAir then
        /// bCar then bHotel, must be kept because each is matched by position.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(104)]
        int DoSalesMessageDialog([MarshalAs(UnmanagedType.BStr)] string Origin, [MarshalAs(UnmanagedType.BStr)] string Destination, int bAir, int bCar, int bHotel);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(105)]
        int SetSelectedSection([MarshalAs(UnmanagedType.BStr)] string SelectedSection);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(106)]
        int ChangeTicketModifiers();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(107)]
        int AirFareSchedule();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(108)]
        int TicketItinerary();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(109)]
        int IsTDSUser();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(110)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSignOnText(int getFromFile);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(111)]
        int NavigateBrowserMDIChildWindow([MarshalAs(UnmanagedType.BStr)] string UniqueID, [MarshalAs(UnmanagedType.BStr)] string URL);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(112)]
        int NewSalesMessagesExist();
        /// <summary>
        /// Four int flags are matched by position. For example, passing (1, 0, 0, 0) sets only the
        /// first, bAir.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(113)]
        int SetIncludedSegments(int bAir, int bCar, int bHotel, int bOther);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(114)]
        int IsSegmentIncluded([MarshalAs(UnmanagedType.BStr)] string Segment);
        /// <summary>
        /// SetViewLevel takes an int and GetViewLevel (116) returns an int. Nothing here ties the
        /// returned value to the argument previously set.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(115)]
        int SetViewLevel(int bMaximum);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(116)]
        int GetViewLevel();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(117)]
        int QueueSignIn();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(118)]
        int ExitQueue();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(119)]
        int QueueRemove();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(120)]
        int QueueCount();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(121)]
        int QueueList();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(122)]
        int InQueueMode();
        /// <summary>
        /// The int Type and the string tktnum go over as VT_I4 and BSTR. The returned string can be
        /// null, like every other BSTR return here.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(123)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetAdditionalDocProdInfo(int Type, [MarshalAs(UnmanagedType.BStr)] string tktnum);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(124)]
        int AddPageToStack([MarshalAs(UnmanagedType.BStr)] string PageText);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(125)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFwd();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(126)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBack();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(127)]
        int BackEnabled();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(128)]
        int FwdEnabled();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(129)]
        int SetHome();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(130)]
        int RetrieveCurrentPNR();

        /// <summary>
        /// ColNameAry is a single string, not an array, so no array marshaling happens. Any list of
        /// names has to be packed into one string by the caller, and bDebugMode is a plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(131)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetGeneralTableData([MarshalAs(UnmanagedType.BStr)] string DBName, [MarshalAs(UnmanagedType.BStr)] string TableName, [MarshalAs(UnmanagedType.BStr)] string ColNameAry, int bDebugMode);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(132)]
        int CommissionCalculator();

        /// <summary>
        /// The four custom-toolbar members at DispIds 133 to 136 all take the same int nIndex. The
        /// enable and show setters add a second int flag.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(133)]
        int IsCustomToolbarButtonEnabled(int nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(134)]
        int EnableCustomToolbarButton(int nIndex, int bEnable);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(135)]
        int IsCustomToolbarButtonVisible(int nIndex);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(136)]
        int ShowCustomToolbarButton(int nIndex, int bShow);

        /// <summary>
        /// sCommand and sReceived are both strings and can be swapped without a compile error. The
        /// reply is a copied BSTR that may be null.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(137)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ExecuteQueueFunction([MarshalAs(UnmanagedType.BStr)] string sCommand, [MarshalAs(UnmanagedType.BStr)] string sReceived);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(138)]
        int BestBuy();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(139)]
        int BestBuyRegardless();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(140)]
        int GetHost();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(141)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTDSXMLData();

        /// <summary>
        /// The request XML and the Identity string are passed unchanged, and the reply string is
        /// whatever the server builds, or null for a null BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(142)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ExecuteXMLQuery([MarshalAs(UnmanagedType.BStr)] string XMLRequest, [MarshalAs(UnmanagedType.BStr)] string Identity);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(143)]
        int DisplayFinalCopyData();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(144)]
        int DisplayPolicySummary();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(145)]
        int DisplayProfileNotes();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(146)]
        int GetTDSTraveler();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(147)]
        int EnableTDSFinalCopy();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(148)]
        int EnableTDSInitialCopy();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(149)]
        int EnableTDSPolicySummary();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(150)]
        int EnableTDSProfileNotes();

        /// <summary>
        /// ArrivalDate is a string, not a DateTime, so no date marshaling takes place. The caller
        /// has to format the date into text before passing it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(151)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetHotelDescriptions([MarshalAs(UnmanagedType.BStr)] string ApolloID, [MarshalAs(UnmanagedType.BStr)] string ArrivalDate);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(152)]
        int EnableTDSGetTraveler();

        /// <summary>
        /// All seven arguments are strings, so any two can be swapped without a compile error. The
        /// call returns an int rather than the descriptions themselves.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(153)]
        int GetCarDescriptions([MarshalAs(UnmanagedType.BStr)] string StartDt, [MarshalAs(UnmanagedType.BStr)] string City, [MarshalAs(UnmanagedType.BStr)] string LocationCategory, [MarshalAs(UnmanagedType.BStr)] string LocationExpansion, [MarshalAs(UnmanagedType.BStr)] string LocationNumber, [MarshalAs(UnmanagedType.BStr)] string CarSupplier, [MarshalAs(UnmanagedType.BStr)] string ChainCode);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(154)]
        int TDSValidate();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(155)]
        int GetOrdinalPositionOfSegment(int nSegmentNumber);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(156)]
        int GetSalesMessagesForSegment(int nSegmentNumber);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(157)]
        int TDSIsCorporatePolicyActive();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(158)]
        int TDSShowAfterSellData();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(159)]
        int IsTDSProfileActive();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(160)]
        int MDIChildWindowAction([MarshalAs(UnmanagedType.BStr)] string WindowType, int nActionType);

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(161)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCurrentFareQuote();

        /// <summary>
        /// This member takes no arguments and returns the server's int. Like every member here, it
        /// runs through IDispatch::Invoke on the calling thread's COM proxy.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(162)]
        int DoEvents();

        /// <summary>
        /// DispId 163 is the highest in the interface, so a member added later would need a new,
        /// unused number to avoid colliding with an existing call.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(163)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetKeyboardType();
    }

}
