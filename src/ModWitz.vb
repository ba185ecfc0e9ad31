Imports Ingr.SP3D.Common.Middle


'Moudle with gparameters is nit allowed ,therefore 
'the default name starts with Mod["Part#"]

Module ModWitz
  ''' <summary>
  ''' Consistent with MMPERINCH: 1000 / 25.4 = 39.3700787 inches per meter, and INCHPERMM is 1 /
  ''' 25.4.
  ''' </summary>
  Public Const INCHPERMETER As Double = 3.93700787402E+01
  Public Const INCHPERMM As Double = 0.0393700787402
  Public Const MMPERINCH As Double = 25.4
  Public Const METERPERMM As Double = 1 / 1000.0
  ''' <summary>
  ''' Example: 90 * RADIANSPERGRAD = 1.5708.
  ''' </summary>
  Public Const RADIANSPERGRAD As Double = Math.PI / 180.0
  Public Const UNDERLINE As String = "_"
  ''' <summary>
  ''' Run.OnStart replaces this instance before it creates MyParameters.
  ''' </summary>
  Public gFrmLog As New FrmLog(FrmLog.Media.Form)
  Public gParameters As MyParameters
  ''' <summary>
  ''' Three decimals, with a decimal comma turned into a point so the text does not depend on
  ''' culture. For example, (1.5, 2, -0.25) gives "1.500, 2.000, -0.250".
  ''' </summary>
  Public Function PosToString(ByVal oPos As Ingr.SP3D.Common.Middle.Position) As String
    Return (oPos.X.ToString("0.000").Replace(","c, "."c) & ", " & _
            oPos.Y.ToString("0.000").Replace(","c, "."c) & ", " & _
            oPos.Z.ToString("0.000").Replace(","c, "."c))
  End Function
  Public Class MyParameters
    Inherits frmParameter.ScParameter
    <frmParameter.scParAttribute("Path of configuration file.", _
        codelist:="FILER|XML files(*.xml)|*.xml|All Files|*.*")> _
    Public ConfigFile As String = "ObdazoConfig.xml"


    <frmParameter.scParAttribute("Directory for Adding STK files", _
      name:="LastDirectory", codelist:="DIRECTORY|Directory for Import")> _
    Public LastDirectory As String = ""

    <frmParameter.scParAttribute("S3D System to find supports at start of program " & _
          " (when Export tab is selected)")> _
    Public StartExportSystem As Ingr.SP3D.Common.Middle.BusinessObject = Nothing
    <frmParameter.scParAttribute("Directory to read .stk files at start of " & _
"program (when Import tab is selected)", codelist:="DIRECTORY|Directory to Import stk files.")> _
    Public StartImportDirectory As String = ""
    <frmParameter.scParAttribute("Comma separated list of interfaces for Systems to list.", name:="SystemInterfaceList")> _
    Public SystemInterface As String = _
      "IJAreaSystem," & _
      "IJConduitSystem," & _
      "IJDuctingSystem," & _
      "IJElectricalSystem," & _
      "IJMachinerySystem," & _
      "IJGenericSystem," & _
      "IJPipelineSystem," & _
      "IJPipingSystem," & _
      "IJStructuralSystem," & _
      "IJUnitSystem"

    <frmParameter.scParAttribute("Epsilon to compare against 0", name:="Epsilon")> _
Public EPSILON As Double = 0.005

    <frmParameter.scParAttribute("Documentation file", name:="HelpFile")> _
      Public HelpFile As String = "Sp3dObdazo.pdf"

    <frmParameter.scParAttribute("Editor to show the .fin/.stk files", name:="Editor")> _
Public Editor As String = "notepad"
    <frmParameter.scParAttribute("Color for hilight graphic", name:="Color")> _
    Public mColor As Integer = &HFFFFFF
    <frmParameter.scParAttribute("Pattern for hilight graphic", name:="Pattern")> _
    Public mPattern As Ingr.SP3D.Common.Client.Services.HiliterBase.HiliterLinePattern _
      = Ingr.SP3D.Common.Client.Services.HiliterBase.HiliterLinePattern.TrueSolid
    <frmParameter.scParAttribute("Line width for hilight graphic", name:="Width")> _
    Public mLineWidth As Double = 4.0   'Default Value=1

    Public UseProjection As Boolean = True
    <frmParameter.scParAttribute("List of OBIDs of supports used for testing")> _
    Public TestSupports As String = ""
    <frmParameter.scParAttribute("If true, the original position is not adjusted to S3D specific configuration")> _
    Public OriginalPosition As Boolean = False
    <frmParameter.scParAttribute("If true, the support name is always changed into the name of the stk file")> _
 Public SupportGetStkFileName As Boolean = False


    Public Sub New(Optional ByVal bCaseInsensitive As Boolean = True)
      MyBase.New()

      ' Defaults are set first, so the file or the command argument can override them later.
      SetDefaults()
      '========================================================================
      'Adding Property for values displayed in Parameter Form
      'This is not visible in Parameter Grid
      '=========================================================================
      AddProperty("ErrorLevel", gFrmLog, _
           "Severity of errors to write to logfile:" + vbCrLf + _
            FrmLog.ErrorLevelNames(vbCrLf), "ErrorLevel", Nothing, _
           FrmLog.ErrorLevelNames("|"), "Logfile", Nothing, False)
      AddProperty("LogPath", gFrmLog, "Filepath of logfile", Nothing, Nothing, _
        "FILEW|Logfiles (*.log)|*.log|All Files (*.*)|*.*", Nothing, Nothing, False)
      AddProperty("Header", gFrmLog, _
        "Header of Logfiles" + vbCrLf + _
         "readonly property", Nothing, Nothing, "", Nothing, Nothing, False)

      ' Messages gathered during construction go only to the debug output.
      If Messages.Length > 0 Then
        Debug.Print(Messages.ToString)
      End If
    End Sub
    Private Sub MyParameters_MessageEv(ByVal sText As String) Handles Me.MessageEv
      ' Every parameter message is logged with error severity.
      gFrmLog.Output(sText, FrmLog.ErrorStates.ES_Error, "") 'Error that is shown when dialog with modeless error should not be shown immediately
    End Sub
  End Class
  ''' <summary>
  ''' Replaces %NAME% environment variables, then makes relative paths absolute under the
  ''' application directory. For example, "%TEMP%\a.xml" splits into "", "TEMP", "\a.xml", so
  ''' variable names sit at the odd indices. An unknown variable keeps its name but loses its
  ''' percent signs.
  ''' </summary>
  Public Function FullPath(ByVal sLocal As String) As String
    Dim sSplit() As String
    Dim sUpn As String

    'Replace environment variables by their value
    Dim sOut As String = sLocal
    If sOut.Contains("%") Then
      sSplit = sOut.Split("%"c)
      For i = 1 To sSplit.Length - 1 Step 2
        sUpn = Environment.GetEnvironmentVariable(sSplit(i))
        If Not sUpn Is Nothing Then
          sSplit(i) = sUpn
        End If
      Next i
      sOut = String.Join("", sSplit)
    End If

    ' A path shorter than two characters has no drive letter, so it is taken as relative.
    If Not sOut.StartsWith("\\") AndAlso _
      Not (sOut.Length > 1 AndAlso sOut.Substring(1, 1) = ":") Then
      sOut = My.Application.Info.DirectoryPath + "\" + sOut
    End If
    Return sOut
  End Function
  ''' <summary>
  ''' Removes braces and hyphens from the object ID.
  ''' </summary>
  Public Function ObidString(ByVal oBo As Ingr.SP3D.Common.Middle.BusinessObject) As String
'''Purpose:     Converts Obid to String that can be read in Spreadsheet.
'''Parameters:  oBo, object whose Obid is converted                    
'''Returns:     Obid as String       


    Return oBo.ObjectID.Replace("{", "").Replace("}", "").Replace("-", "")
  End Function
  Public Function getProperty(ByVal oBo As BusinessObject, _
                              ByVal sInterface As String, _
                              ByVal sName As String, _
                              Optional ByVal dFactor As Double = 1, _
                      Optional ByVal dAddition As Double = 0) As String
'''General: Get Property Value from Businessobject and formats it for output.
'''Parameters:  oBo, Businessobject from whcih the property is taken. If the
'''             object does not support the interface, the empty string is returned                    
'''             sInterface, Name of the interface that is searched for the property. If
'''             not found, the empty string is returned
'''             sName, Name of the property.
'''             dFactor, if property value is double it is multiplied with dFactor
'''             (e.g. convert lengths in meters to millimeters)
'''             dAddition, if property value is double it eis added before
'''             multiplying with dfactor (e.g. Convert from cl to ahf)
'''Returns:     Property value or empty string

    Try
      If oBo Is Nothing Then
        Return ""
      End If
      If Not oBo.SupportsInterface(sInterface) Then
        Return ""
      End If

      Dim oPropV As Ingr.SP3D.Common.Middle.PropertyValue = _
                              oBo.GetPropertyValue(sInterface, sName)
      Dim oProp As Ingr.SP3D.Common.Middle.PropertyInfo = _
                              oPropV.PropertyInfo


      Select Case oProp.PropertyType
        Case Ingr.SP3D.Common.Middle.Services.SP3DPropType.DoubleProperty
          Dim dProp As Ingr.SP3D.Common.Middle.PropertyValueDouble = oPropV

          ' An unset double yields the empty string, just like a missing interface.
          If dProp.PropValue Is Nothing Then
            Return ""
          End If
          ' The addition is applied before the factor: (0.25 + 0) * 1000 gives 250.
          Dim dRes As Double = CDbl(((dProp.PropValue + dAddition) * dFactor))

          ' N3 in the invariant culture adds thousands separators, so 1234.5 becomes "1,234.500".
          Return dRes.ToString("N3", System.Globalization.CultureInfo.InvariantCulture)
        Case Else
          ''For other data types no formatting
          Return (oPropV.ToString)
      End Select

    Catch ex As System.Exception
      ' Frame 1 is the caller of getProperty, which is logged as the source before the exception
      ' is rethrown to it.
      Ingr.SP3D.Common.Middle.Services.MiddleServiceProvider.ErrorLogger.Log( _
            -1, "PipingMTO.getProperty", ex.ToString, String.Empty, _
            New System.Diagnostics.StackTrace().GetFrame(1).GetMethod().Name, _
            String.Empty, String.Empty, -1)
      Throw
    End Try
  End Function

End Module
