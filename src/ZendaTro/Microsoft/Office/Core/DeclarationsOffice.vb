Imports ZendaTro
#Region "Microsoft.Office.Core"
Namespace Global.Microsoft.Office.Core
''' <summary>
''' Office enum of the point a shape is scaled from. The name and the member values must match
''' Office's exactly.
''' </summary>
Public Enum MsoScaleFrom

    ''' <summary>
    ''' These values reach COM as plain integers, so each must equal the type library's number. The
    ''' names select which point scaling is measured from.
    ''' </summary>
    msoScaleFromTopLeft = 0
    msoScaleFromMiddle = 1
    msoScaleFromBottomRight = 2

End Enum

''' <summary>
''' Preset styles of a shape or a line.
''' </summary>
Public Enum MsoShapeStyleIndex

    ''' <summary>
    ''' -2 is also the Mixed value in MsoTextOrientation and MsoTriState, so a Mixed result is the
    ''' same integer across these enums.
    ''' </summary>
    msoShapeStyleMixed = -2
    msoShapeStyleNotAPreset = 0
    ''' <summary>
    ''' Shape presets run without gaps from 1 to 42.
    ''' </summary>
    msoShapeStylePreset1 = 1
    msoShapeStylePreset2 = 2
    msoShapeStylePreset3 = 3
    msoShapeStylePreset4 = 4
    msoShapeStylePreset5 = 5
    msoShapeStylePreset6 = 6
    msoShapeStylePreset7 = 7
    msoShapeStylePreset8 = 8
    msoShapeStylePreset9 = 9
    msoShapeStylePreset10 = 10
    msoShapeStylePreset11 = 11
    msoShapeStylePreset12 = 12
    msoShapeStylePreset13 = 13
    msoShapeStylePreset14 = 14
    msoShapeStylePreset15 = 15
    msoShapeStylePreset16 = 16
    msoShapeStylePreset17 = 17
    msoShapeStylePreset18 = 18
    msoShapeStylePreset19 = 19
    msoShapeStylePreset20 = 20
    msoShapeStylePreset21 = 21
    msoShapeStylePreset22 = 22
    msoShapeStylePreset23 = 23
    msoShapeStylePreset24 = 24
    msoShapeStylePreset25 = 25
    msoShapeStylePreset26 = 26
    msoShapeStylePreset27 = 27
    msoShapeStylePreset28 = 28
    msoShapeStylePreset29 = 29
    msoShapeStylePreset30 = 30
    msoShapeStylePreset31 = 31
    msoShapeStylePreset32 = 32
    msoShapeStylePreset33 = 33
    msoShapeStylePreset34 = 34
    msoShapeStylePreset35 = 35
    msoShapeStylePreset36 = 36
    msoShapeStylePreset37 = 37
    msoShapeStylePreset38 = 38
    msoShapeStylePreset39 = 39
    msoShapeStylePreset40 = 40
    msoShapeStylePreset41 = 41
    msoShapeStylePreset42 = 42
    ''' <summary>
    ''' Line presets use a separate block offset by 10000, so preset n is 10000 + n. For example,
    ''' msoLineStylePreset21 is 10021, which cannot collide with shape presets 1 to 42.
    ''' </summary>
    msoLineStylePreset1 = 10001
    msoLineStylePreset2 = 10002
    msoLineStylePreset3 = 10003
    msoLineStylePreset4 = 10004
    msoLineStylePreset5 = 10005
    msoLineStylePreset6 = 10006
    msoLineStylePreset7 = 10007
    msoLineStylePreset8 = 10008
    msoLineStylePreset9 = 10009
    msoLineStylePreset10 = 10010
    msoLineStylePreset11 = 10011
    msoLineStylePreset12 = 10012
    msoLineStylePreset13 = 10013
    msoLineStylePreset14 = 10014
    msoLineStylePreset15 = 10015
    msoLineStylePreset16 = 10016
    msoLineStylePreset17 = 10017
    msoLineStylePreset18 = 10018
    msoLineStylePreset19 = 10019
    msoLineStylePreset20 = 10020
    msoLineStylePreset21 = 10021

End Enum

''' <summary>
''' No member has the value 0, so a zero read from COM converts to an unnamed enum value.
''' </summary>
Public Enum MsoTextOrientation

    msoTextOrientationMixed = -2
    msoTextOrientationHorizontal = 1
    msoTextOrientationUpward = 2
    msoTextOrientationDownward = 3
    msoTextOrientationVerticalFarEast = 4
    msoTextOrientationVertical = 5
    msoTextOrientationHorizontalRotatedFarEast = 6

End Enum

''' <summary>
''' A three-valued Office Boolean with two distinct true values and two special negative values.
''' </summary>
Public Enum MsoTriState

    ''' <summary>
    ''' msoTrue is -1, the same integer as CType(True, Integer) in VB and as the COM VARIANT_TRUE.
    ''' </summary>
    msoTrue = -1
    msoFalse = 0
    ''' <summary>
    ''' msoCTrue is a second true value, 1, so a test against msoTrue alone misses it.
    ''' </summary>
    msoCTrue = 1
    msoTriStateToggle = -3
    msoTriStateMixed = -2

End Enum


''' <summary>
''' Values run from 0 to 5 in declaration order, so each name's number equals its position.
''' </summary>
Public Enum MsoZOrderCmd

    msoBringToFront = 0
    msoSendToBack = 1
    msoBringForward = 2
    msoSendBackward = 3
    msoBringInFrontOfText = 4
    msoSendBehindText = 5

End Enum
End Namespace
#End Region

#Region "Microsoft.Office.Interop.Excel"
Namespace Global.Microsoft.Office.Interop.Excel
''' <summary>
''' InterfaceType(2S) is ComInterfaceType.InterfaceIsIDispatch. Calls go through IDispatch by
''' DispId, so each DispId must match Excel's, and member order does not matter.
''' </summary>
<System.Runtime.InteropServices.ComImport()> _
<System.Runtime.InteropServices.Guid("00020846-0000-0000-C000-000000000046")> _
<System.Runtime.InteropServices.InterfaceType(2S)> _
Public Interface Range
    Inherits IEnumerable

    ''' <summary>
    ''' DispId 0 makes this the COM default member, and Default lets VB write rng(row, col). Both
    ''' indexes travel as VARIANTs (UnmanagedType.Struct) and may be omitted.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(0)> _
    Default Property _Default(<System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal RowIndex As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal ColumnIndex As Object) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> Object
    ''' <summary>
    ''' What and Replacement are required. The six optional VARIANT arguments may be left out, and
    ''' omitted Optional Object arguments are passed as missing values. The Boolean result comes
    ''' back from Excel.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(226)> _
    Function Replace(<System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal What As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Replacement As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal LookAt As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal SearchOrder As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal MatchCase As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal MatchByte As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal SearchFormat As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal ReplaceFormat As Object) As Boolean
    ''' <summary>
    ''' The property is typed Object rather than String because it is marshalled as a VARIANT, so
    ''' callers must convert the result.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(138)> _
    ReadOnly Property Text() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> Object
    ''' <summary>
    ''' Members the callers use beyond those above; For Each walks the cells.
    ''' </summary>
    Property Value() As Object
    ReadOnly Property Cells() As Range
    ReadOnly Property Count() As Integer
    Property Locked() As Object
    Property FormulaHidden() As Object
    Function [Select]() As Object
    Function Copy(Optional ByVal Destination As Object = Nothing) As Object
End Interface

''' <summary>
''' No InterfaceType is given, so the default dual layout applies. DefaultMemberAttribute lets
''' late-bound VB code and reflection treat _Default as the default member.
''' </summary>
<System.Runtime.InteropServices.ComImport()> _
<System.Reflection.DefaultMemberAttribute("_Default")> _
<System.Runtime.InteropServices.Guid("000208D5-0000-0000-C000-000000000046")> _
Public Interface _Application

    ''' <summary>
    ''' Returns the workbook collection as an interface pointer (UnmanagedType.Interface), typed by
    ''' the Workbooks interface below.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(572)> _
    ReadOnly Property Workbooks() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> Workbooks

    ''' <summary>
    ''' The DispId 0 default member, returned as a BSTR and converted to String.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(0)> _
    ReadOnly Property _Default() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> String

    ''' <summary>
    ''' DispId 302, taking no arguments.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(302)> _
    Sub Quit()

    ''' <summary>
    ''' The version comes back as BSTR text, so it must be parsed before any numeric comparison.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(392)> _
    ReadOnly Property Version() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> String
End Interface

''' <summary>
''' Inherits IEnumerable, so For Each can walk the collection.
''' </summary>
<System.Runtime.InteropServices.ComImport()> _
<System.Runtime.InteropServices.Guid("000208DB-0000-0000-C000-000000000046")> _
Public Interface Workbooks
    Inherits IEnumerable

    ''' <summary>
    ''' A read-only default indexer: Workbooks(i) takes a VARIANT index, so a number or a string
    ''' both marshal.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(0)> _
    Default ReadOnly Property _Default(<System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Index As Object) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> Workbook
    ''' <summary>
    ''' LCIDConversionAttribute(15) makes the marshaler pass the current thread's locale ID as an
    ''' extra argument at zero-based position 15, right after the 15 declared parameters Filename
    ''' through CorruptLoad. Filename is the only required argument and is passed as a BSTR.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(1923)> _
    <System.Runtime.InteropServices.LCIDConversionAttribute(15)> _
    Function Open(<System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal Filename As String, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal UpdateLinks As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal [ReadOnly] As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Format As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Password As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal WriteResPassword As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal IgnoreReadOnlyRecommended As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Origin As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Delimiter As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Editable As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Notify As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Converter As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal AddToMru As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Local As Object, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Optional(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal CorruptLoad As Object) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)> Workbook
    ''' <summary>
    ''' Members the callers use beyond those above.
    ''' </summary>
    Function Add(Optional ByVal Template As Object = Nothing) As Workbook
    Sub Close()
    ReadOnly Property Count() As Integer
End Interface


''' <summary>
''' This interface is dispatch-only like Range, so only the DispId of Activate must match.
''' </summary>
<System.Runtime.InteropServices.ComImport()> _
<System.Runtime.InteropServices.Guid("000208CF-0000-0000-C000-000000000046")> _
<System.Runtime.InteropServices.InterfaceType(2S)> _
Public Interface ChartObject
    ''' <summary>
    ''' The result is a VARIANT, returned as Object.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(304)> _
    Function Activate() As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> Object
End Interface

''' <summary>
''' Inherits IEnumerable, so For Each can walk the sheets.
''' </summary>
<System.Runtime.InteropServices.ComImport()> _
<System.Runtime.InteropServices.Guid("000208D7-0000-0000-C000-000000000046")> _
Public Interface Sheets
    Inherits IEnumerable

    ''' <summary>
    ''' DispId 118, returning an Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(118)> _
    ReadOnly Property Count() As Integer

    ''' <summary>
    ''' Items come back as a raw IDispatch Object rather than a specific sheet interface, so callers
    ''' must cast them or use late binding.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(0)> _
    Default ReadOnly Property _Default(<System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.[Struct])> ByVal Index As Object) As <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)> Object

End Interface
End Namespace

#End Region
