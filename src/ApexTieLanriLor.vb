' Builds ties between two parallel cold-rolled purlins as a joint rule, with the manufacturer
' fixed by the subclass that calls the constructor. Query picks two purlins, checks them against
' the main support table and against each other, then takes existing ties whose section name
' carries the manufacturer prefix; if that selection ends with an input error it takes two rafters
' instead. CreateObjects reads the inputs back from the joint, checks them again, and loads hole
' and section data from four support tables. It then builds a facing coordinate system on each
' purlin, works out tie positions along them, and creates the ties, holes, weld and miter
' shortenings. These steps share the m_ fields, so they must run in the order CreateObjects calls
' them.
Imports System.Runtime.InteropServices
Imports ASBaseLibrary
Imports AstSTEELAUTOMATIONLib
Imports DSCODBCCOMLib

''' <summary>
''' Overrides the ASRuleBase hooks Query, CreateObjects and GetUserPages; being MustInherit, it is
''' only used through subclasses that pass an eManufacturerAndType to the constructor.
''' </summary>
Public MustInherit Class ApexTieLanriLor
    Inherits ASRuleBase

#Region "Constants"

    Private Const RULE_FIRST_VERSION As Integer = 1
    ''' <summary>
    ''' Written to MyBase.Version in the constructor.
    ''' </summary>
    Private Const CURRENT_RULE_VERSION As Integer = 1

    ''' <summary>
    ''' The constructor picks one of these per manufacturer and assigns it to
    ''' MyBase.DefaultsTableName.
    ''' </summary>
    Private Const DEFAULT_TABLE_NAME_MIVIRA As String = "UK2_DFT_MiviraCRAccessories"
    Private Const DEFAULT_TABLE_NAME_JALVITIX As String = "UK2_DFT_JalvitixCRAccessories"

    ''' <summary>
    ''' Keys passed to GetGUIString to fetch prompt, caption, message and button text.
    ''' </summary>
    Private Const FIRST_PURLIN_SELECTION As Integer = 83033
    Private Const SECOND_PURLIN_SELECTION As Integer = 83034
    Private Const EXISTING_TIE_SELECTION As Integer = 83035
    Private Const FIRST_RAFTER_SELECTION As Integer = 83036
    Private Const SECOND_RAFTER_SELECTION As Integer = 83037
    Private Const INVALID_MEMBER_SELECTION As Integer = 83038
    Private Const THE_SELECTED_MEMBER As Integer = 83039
    Private Const NOT_VALID_FOR_THIS_MACRO As Integer = 83040
    Private Const INVALID_SELECTION_SET As Integer = 83041
    Private Const THE_SELECTED_MEMBERS As Integer = 83042
    Private Const PURLINS_NOT_SAME_DEPTH As Integer = 83043
    Private Const PURLINS_NOT_SAME_PITCH As Integer = 83044
    Private Const PURLINS_NOT_VALID_ORIENTATION As Integer = 83054
    Private Const PURLINS_POSITION_ARE_INCORRECT As Integer = 83055
    Private Const ARE_NOT_PARALLEL As Integer = 83045
    Private Const ARE_NOT_SAME_STDS As Integer = 83046
    Private Const RESELECT_OR_CANCEL As Integer = 83562
    Private Const TIES_NOT_FROM_MANUFACTURER As Integer = 83048
    Private Const MANUFACTURER_PROMPT_NUMBER_MIVIRA As Integer = 83049
    Private Const MANUFACTURER_PROMPT_NUMBER_JALVITIX As Integer = 83050
    Private Const RAFTERS_NOT_PARALLEL As Integer = 83051
    Private Const RESELECT_BUTTON As Integer = 83567
    Private Const CANCEL_BUTTON As Integer = 83568
    Private Const ALREADY_INCLUDED As Integer = 83056

    ''' <summary>
    ''' Support table names; each is opened with the "AstorRules." prefix through
    ''' OdbcTable.SetCurrent.
    ''' </summary>
    Friend Const SUPPORT_TBL_MAIN As String = "UK_SPT_CR_Accessories"
    Friend Const SUPPORT_TBL_STDS As String = "UK_SPT_CR_Accessories_Stds"
    Friend Const SUPPORT_TBL_TIES As String = "UK_SPT_CR_Accessories_Struts"
    Friend Const SUPPORT_TBL_SECTIONS As String = "UK_SPT_CR_Accessories_Sections"

    ''' <summary>
    ''' Both role names are "None"; CreateTies passes them to ConstructRole for the weld and hole
    ''' roles.
    ''' </summary>
    Friend Const MODEL_ROLE_WELDS As String = "None"
    Friend Const MODEL_ROLE_HOLES As String = "None"

    ''' <summary>
    ''' Joint property keys registered in the constructor; the JD_ keys are the ones registered as
    ''' not persistent.
    ''' </summary>
    Friend Const J1_TIE_POSITIONS As String = "ApexSystemType"
    Friend Const J1_TIE_SETOUT_1_USER_DEFINED As String = "SettingOut1"
    Friend Const J1_TIE_SETOUT_2_USER_DEFINED As String = "SettingOut2"
    Friend Const J1_TIE_SETOUT_3_USER_DEFINED As String = "SettingOut3"
    Friend Const J1_TIE_PLACEMENT As String = "ApexTiePlacement"
    Friend Const JS_MODEL_ROLE_TIE As String = "ApexTieRoleName"
    Friend Const JS_DESIGN_SYSTEM_EXIST As String = "DesignSystemExist"

    Protected Const JD_TIE_MATERIAL As String = "ApexTieMaterial"
    Protected Const JD_TIE_COATING As String = "ApexTieCoating"
    Protected Const JD_TIE_NAME As String = "ApexTieName"
    Protected Const JD_TIE_COMMODITY As String = "ApexTieCommodity"
    Protected Const JD_TIE_PREFIX As String = "ApexTiePrefix"

#End Region ' Constants

#Region "Private Variables"

    ''' <summary>
    ''' Set once in the constructor from the enum value; an enum value outside both cases leaves
    ''' them at Nothing or zero.
    ''' </summary>
    Private m_ManufacturerAndType As eManufacturerAndType
    Private m_ManufacturerString As String
    Private m_ManufacturerStringPrefix As String
    Private m_ManufacturerPromptNo As Integer

    ''' <summary>
    ''' One cursor shared by ValidateSinglePurlin, Query, ValidateMembers and
    ''' ReadValuesFromSPTTable; every search or SetCurrentKey moves its current row, so each GetAt
    ''' read must follow SetCurrentKey on the row it means.
    ''' </summary>
    Private m_MainSupportTable As OdbcTable = New OdbcTableClass()

    ''' <summary>
    ''' Purlin data from the main table: height from column 4, thickness from column 5, cleat
    ''' standard from column 13; the CS fields are rebuilt in CalcPurlinCSs as the frames the ties
    ''' are placed in.
    ''' </summary>
    Private m_Purlin1 As StraightBeam
    Private m_Purlin1Height As Double
    Private m_Purlin1Thk As Double
    Private m_Purlin1CS As DSCGEOMCOMLib.CS3d = New DSCGEOMCOMLib.CS3dClass()
    Private m_Purlin1Cleat As String
    Private m_Purlin2Cleat As String
    Private m_Purlin2 As StraightBeam
    Private m_Purlin2Height As Double
    Private m_Purlin2Thk As Double
    Private m_Purlin2CS As DSCGEOMCOMLib.CS3d = New DSCGEOMCOMLib.CS3dClass()

    Private m_Rafter1 As StraightBeam
    Private m_Rafter2 As StraightBeam

    ''' <summary>
    ''' Stays 0 on the rafter path; on the existing-tie path ValidateMembers sets it to the number
    ''' of ties, and CreateHoles cuts holes only while it is zero or less.
    ''' </summary>
    Private m_NoOfTies As Integer = 0
    Private m_TieSectionName As String
    Private m_TieSectionClass As String

    ''' <summary>
    ''' Hole layout read in ReadValuesFromSPTTable: gauge lines from main-table columns 7 and 8, the
    ''' rest from the ties table.
    ''' </summary>
    Private m_GaugeLine1 As Double
    Private m_GaugeLine2 As Double
    Private m_HoleShape As String
    Private m_NoOfHolesColumn As Integer
    Private m_NoOfGaugeLine As Integer
    Private m_PitchHolesColumn As Double
    Private m_PointRefFactor As Double
    Private m_BoltDia As Double

    ''' <summary>
    ''' Half the hole column pitch along purlin 1's frame Z, signed by the placement property;
    ''' applied to the frames in CreateTies and to each hole CS in CreateHoles.
    ''' </summary>
    Private m_OffsetVector As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
    Private m_OffsetFactor As Double = 0

    ''' <summary>
    ''' Tie positions as Z coordinates in purlin 1's local frame; CreateTies builds one set of three
    ''' tie members for each entry.
    ''' </summary>
    Private m_TiePositions As Collection = New Collection()

    ''' <summary>
    ''' Collects every object the rule creates; handed to ThisJoint.CreatedObjects at the end of
    ''' CreateObjects.
    ''' </summary>
    Private m_OutPutObjs As AstObjectsArr
    Private m_TieRole As Role
    Private m_HoleRole As Role

#End Region ' Private Variables

#Region "Properties"

    Public ReadOnly Property ManufacturerAndType() As eManufacturerAndType
        Get
            Return m_ManufacturerAndType
        End Get
    End Property

    Public ReadOnly Property ManufacturerString() As String
        Get
            Return m_ManufacturerString
        End Get
    End Property

    Public ReadOnly Property ManufacturerStringPrefix() As String
        Get
            Return m_ManufacturerStringPrefix
        End Get
    End Property

    Public ReadOnly Property ManufacturerPromptNo() As Integer
        Get
            Return m_ManufacturerPromptNo
        End Get
    End Property

#End Region ' Properties

#Region "Constructor"

    ''' <summary>
    ''' Any failure here, including a property registration error, is shown in a message box and
    ''' turned into CancelRuleException so the rule is not built half-initialised.
    ''' </summary>
    Public Sub New(currentType As eManufacturerAndType)
        Try
            m_ManufacturerAndType = currentType

            Select Case m_ManufacturerAndType
                Case eManufacturerAndType.kMivira
                    MyBase.DefaultsTableName = DEFAULT_TABLE_NAME_MIVIRA
                    m_ManufacturerStringPrefix = "MINELIA"
                    m_ManufacturerString = "Mivira"
                    m_ManufacturerPromptNo = MANUFACTURER_PROMPT_NUMBER_MIVIRA
                Case eManufacturerAndType.kJalvitix
                    MyBase.DefaultsTableName = DEFAULT_TABLE_NAME_JALVITIX
                    m_ManufacturerStringPrefix = "TELROZA"
                    m_ManufacturerString = "Jalvitix"
                    m_ManufacturerPromptNo = MANUFACTURER_PROMPT_NUMBER_JALVITIX
            End Select

            MyBase.Version = CURRENT_RULE_VERSION

            ' Defaults: tie role base name, design system present, "MidSpan" positions, set-outs
            ' 1000, 0 and 0 with non-negative validation, and "Left" placement.
            MyBase.JointProperties.Add(JS_MODEL_ROLE_TIE, "Cold_Rolled_Acc", ePersistency.kPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(JS_DESIGN_SYSTEM_EXIST, eDesignSystemExist.kDSExist, ePersistency.kPersistent, 1, Nothing, False, False)
            MyBase.JointProperties.Add(J1_TIE_POSITIONS, "MidSpan", ePersistency.kPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(J1_TIE_SETOUT_1_USER_DEFINED, 1000.0, ePersistency.kPersistent, 1, New NonNegativeValidation(), True, False)
            MyBase.JointProperties.Add(J1_TIE_SETOUT_2_USER_DEFINED, 0.0, ePersistency.kPersistent, 1, New NonNegativeValidation(), True, False)
            ' SettingOut3 is overwritten by CalcTiePositions with the span left after the
            ' set-outs, so it acts as a computed result rather than an input.
            MyBase.JointProperties.Add(J1_TIE_SETOUT_3_USER_DEFINED, 0.0, ePersistency.kPersistent, 1, New NonNegativeValidation(), False, False)
            MyBase.JointProperties.Add(J1_TIE_PLACEMENT, "Left", ePersistency.kPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(JD_TIE_MATERIAL, "-", ePersistency.kNotPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(JD_TIE_COATING, "-", ePersistency.kNotPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(JD_TIE_NAME, "", ePersistency.kNotPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(JD_TIE_COMMODITY, "", ePersistency.kNotPersistent, 1, Nothing, True, False)
            MyBase.JointProperties.Add(JD_TIE_PREFIX, "AT", ePersistency.kNotPersistent, 1, Nothing, True, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.ApplicationModal)
            Throw New CancelRuleException()
        End Try
    End Sub

#End Region ' Constructor

#Region "Public Overrides"

    ''' <summary>
    ''' Interactive input in a fixed order: purlin 1, purlin 2, then either existing ties or two
    ''' rafters. The input array order it stores (purlins at 0 and 1, ties or rafters from 2) is
    ''' what ValidateMembers and CalcTiePositions index into.
    ''' </summary>
    Public Overrides Sub Query(pAstUI As AstUI)
        Dim rafter1 As StraightBeam = Nothing
        Dim rafter2 As StraightBeam = Nothing

        Try
            MyBase.Query(pAstUI)

            Dim inputObjs As AstObjectsArr = ThisJoint.CreateObjectsArray()
            Dim existingTies As AstObjectsArr = ThisJoint.CreateObjectsArray()
            Dim continueSelect As Boolean = True
            Dim key As Object
            Dim caption As String
            Dim message As String

            ' First purlin
            While continueSelect
                ' Loops until the picked section has a matching support-table row; pressing the
                ' cancel button throws, and the outer Catch turns that into CancelRuleException.
                GeneralHelpers.SelectSingleObject(pAstUI, eClassType.kBeamStraightClass, m_Purlin1, FIRST_PURLIN_SELECTION, True)
                ' A key above 0 means a row was found; its height and cleat standard are kept
                ' because ValidateTwoPurlins compares them against purlin 2.
                key = ValidateSinglePurlin(m_Purlin1)
                If key > 0 Then
                    continueSelect = False
                    m_MainSupportTable.SetCurrentKey(key)
                    m_Purlin1Height = CDbl(m_MainSupportTable.GetAt(4))
                    m_Purlin1Cleat = CStr(m_MainSupportTable.GetAt(13))
                Else
                    caption = GeneralHelpers.DatabaseUtilities.GetGUIString(INVALID_MEMBER_SELECTION)
                    message = GeneralHelpers.DatabaseUtilities.GetGUIString(THE_SELECTED_MEMBER) & " " & m_Purlin1.getProfType().getRunname() & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(NOT_VALID_FOR_THIS_MACRO) & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(RESELECT_OR_CANCEL)
                    If ASMessageBox.Show(message, caption, MessageBoxIcon.Exclamation, GeneralHelpers.DatabaseUtilities.GetGUIString(RESELECT_BUTTON), GeneralHelpers.DatabaseUtilities.GetGUIString(CANCEL_BUTTON), "") = ASMessageBoxResults.Button2 Then
                        Throw New Exception()
                    End If
                    continueSelect = True
                End If
            End While
            inputObjs.Add(m_Purlin1)

            ' Second purlin
            continueSelect = True
            Dim tieCount As Integer
            Dim tie As StraightBeam
            While continueSelect
                Dim isValid As Boolean
                GeneralHelpers.SelectSingleObject(pAstUI, eClassType.kBeamStraightClass, m_Purlin2, SECOND_PURLIN_SELECTION, True)
                isValid = True
                message = ""
                caption = ""

                ' Picking the same member twice is rejected before any table lookup.
                If m_Purlin1.Id = m_Purlin2.Id Then
                    caption = GeneralHelpers.DatabaseUtilities.GetGUIString(INVALID_MEMBER_SELECTION)
                    message = GeneralHelpers.DatabaseUtilities.GetGUIString(THE_SELECTED_MEMBER) & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(ALREADY_INCLUDED)
                    isValid = False
                End If

                If isValid Then
                    key = ValidateSinglePurlin(m_Purlin2)
                    If key > 0 Then
                        m_MainSupportTable.SetCurrentKey(key)
                        m_Purlin2Height = CDbl(m_MainSupportTable.GetAt(4))
                        m_Purlin2Cleat = CStr(m_MainSupportTable.GetAt(13))
                    Else
                        caption = GeneralHelpers.DatabaseUtilities.GetGUIString(INVALID_MEMBER_SELECTION)
                        message = GeneralHelpers.DatabaseUtilities.GetGUIString(THE_SELECTED_MEMBER) & " " & m_Purlin2.getProfType().getRunname() & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(NOT_VALID_FOR_THIS_MACRO)
                        isValid = False
                    End If
                End If

                If isValid Then
                    ' ValidateTwoPurlins replaces message and caption with its own text and
                    ' reason.
                    isValid = ValidateTwoPurlins(m_Purlin1, m_Purlin2, message, caption)
                End If

                If Not isValid Then
                    message = message & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(RESELECT_OR_CANCEL)
                    If ASMessageBox.Show(message, caption, MessageBoxIcon.Exclamation, GeneralHelpers.DatabaseUtilities.GetGUIString(RESELECT_BUTTON), GeneralHelpers.DatabaseUtilities.GetGUIString(CANCEL_BUTTON), "") = ASMessageBoxResults.Button2 Then
                        ' Thrown as a COMException, so it reaches the outer COMException handler
                        ' rather than the inner one around the tie selection.
                        Throw New COMException(GeneralHelpers.DatabaseUtilities.GetGUIString(INVALID_MEMBER_SELECTION), -2147467259)
                    End If
                    continueSelect = True
                Else
                    continueSelect = False
                End If
            End While
            inputObjs.Add(m_Purlin2)

            ' Existing ties of a design system
            Try
                ' A COMException whose code is InputErrorCode or 909995 falls through to the
                ' rafter path below; any other COMException is rethrown to the outer handler.
                GeneralHelpers.SelectMultipleObjects(pAstUI, eClassType.kBeamStraightClass, existingTies, EXISTING_TIE_SELECTION, True)
                tieCount = 0
                For Each tie In existingTies
                    ' Only ties whose section name starts with the manufacturer prefix are kept;
                    ' others are dropped without notice.
                    If tie.getProfType().getSectionName().StartsWith(m_ManufacturerStringPrefix) Then
                        inputObjs.Add(tie)
                        tieCount += 1
                    End If
                Next

                ' When none qualify, a plain Exception is thrown; the inner Catch takes only
                ' COMException, so this cancels the rule through the outer Catch.
                If tieCount = 0 Then
                    message = GeneralHelpers.DatabaseUtilities.GetGUIString(TIES_NOT_FROM_MANUFACTURER) & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(m_ManufacturerPromptNo)
                    ThisJoint.DisplayStringMessage(message, False)
                    Throw New Exception(message)
                End If

                Me.Item(JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSExist
                ' Input order here is purlin 1, purlin 2, then the kept ties; Exit Sub skips the
                ' rafter path.
                ThisJoint.InputObjects = inputObjs
                Exit Sub
            Catch ex As COMException
                If ex.ErrorCode <> ASErrorCodes.InputErrorCode AndAlso ex.ErrorCode <> 909995 Then
                    Throw
                End If
            End Try

            ' No design system: select the rafters
            Me.Item(JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSNotExist

            ' Rafter path: inputs become purlin 1, purlin 2, rafter 1, rafter 2, and
            ' ValidateMembers reads the rafters back at indices 2 and 3.
            GeneralHelpers.SelectSingleObject(pAstUI, eClassType.kBeamStraightClass, rafter1, FIRST_RAFTER_SELECTION, True)
            inputObjs.Add(rafter1)

            caption = GeneralHelpers.DatabaseUtilities.GetGUIString(INVALID_MEMBER_SELECTION)
            ' Built once before the loop because the text does not depend on which member is
            ' picked.
            message = GeneralHelpers.DatabaseUtilities.GetGUIString(THE_SELECTED_MEMBER) & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(ALREADY_INCLUDED) & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(RESELECT_OR_CANCEL)

            continueSelect = True
            While continueSelect
                GeneralHelpers.SelectSingleObject(pAstUI, eClassType.kBeamStraightClass, rafter2, SECOND_RAFTER_SELECTION, True)
                ' Only identity is checked here; rafter parallelism is checked later in
                ' ValidateMembers.
                If rafter2.Id <> rafter1.Id Then
                    continueSelect = False
                Else
                    If ASMessageBox.Show(message, caption, MessageBoxIcon.Exclamation, GeneralHelpers.DatabaseUtilities.GetGUIString(RESELECT_BUTTON), GeneralHelpers.DatabaseUtilities.GetGUIString(CANCEL_BUTTON), "") = ASMessageBoxResults.Button2 Then
                        Throw New Exception()
                    End If
                    continueSelect = True
                End If
            End While
            inputObjs.Add(rafter2)

            ThisJoint.InputObjects = inputObjs

        Catch ex As COMException
            ' Both branches cancel the rule; the message box is skipped for InputAbortCode and
            ' InputErrorCode, so aborting a selection ends without a message.
            If ex.ErrorCode <> ASErrorCodes.InputAbortCode AndAlso ex.ErrorCode <> ASErrorCodes.InputErrorCode Then
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralHelpers.DatabaseUtilities.GetUPSString(MyBase.ApplicationPrompt))
                Throw New CancelRuleException()
            End If
            Throw New CancelRuleException()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, GeneralHelpers.DatabaseUtilities.GetUPSString(MyBase.ApplicationPrompt))
            Throw New CancelRuleException()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the joint from its stored inputs. The order matters: validation fills heights,
    ''' thicknesses and m_NoOfTies; the table read fills the hole data; the offset factor must be
    ''' set before CalcPurlinCSs builds m_OffsetVector; positions need the final frames. On failure
    ''' the joint's driven construction is updated with Updateable held False, the message is shown,
    ''' and the rule is cancelled.
    ''' </summary>
    Public Overrides Sub CreateObjects()
        Try
            MyBase.CreateObjects()

            m_OutPutObjs = ThisJoint.CreateObjectsArray()
            m_MainSupportTable.SetCurrent("AstorRules." & SUPPORT_TBL_MAIN)

            ' Inputs 0 and 1 are always the purlins, as stored by Query.
            m_Purlin1 = ThisJoint.InputObjects(0)
            m_Purlin2 = ThisJoint.InputObjects(1)

            ValidateMembers()
            ReadValuesFromSPTTable()

            ' "Left" gives +1; any other value gives -1, which reverses m_OffsetVector.
            If Me.Item(J1_TIE_PLACEMENT).Value = "Left" Then
                m_OffsetFactor = 1
            Else
                m_OffsetFactor = -1
            End If

            CalcPurlinCSs()
            CalcTiePositions()
            CreateTies()

            ThisJoint.CreatedObjects = m_OutPutObjs
            ThisJoint.SaveData(Me)
            MyBase.Dialogs.UpdateDisplays()
        Catch ex As Exception
            ThisJoint.Updateable = False
            ThisJoint.UpdateDrivenConstruction()
            ThisJoint.Updateable = True
            ThisJoint.DisplayStringMessage(ex.Message, False)
            Throw New CancelRuleException()
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the application prompt per manufacturer and the first-page bitmap by whether a
    ''' design system exists, then adds the ApexTieDesignSystem page before the base class builds
    ''' the pages.
    ''' </summary>
    Public Overrides Sub GetUserPages(pagesRet As RulePageArray, pPropSheetData As PropertySheetData)
        Try
            Select Case m_ManufacturerAndType
                Case eManufacturerAndType.kMivira
                    MyBase.ApplicationPrompt = 83250
                Case eManufacturerAndType.kJalvitix
                    MyBase.ApplicationPrompt = 83255
            End Select

            If Me.Item(JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSNotExist Then
                MyBase.Dialogs.FirstPageBitmap = 20448
            Else
                MyBase.Dialogs.FirstPageBitmap = 20447
            End If

            MyBase.Dialogs.Add(New ApexTieDesignSystem(), 83249)

            MyBase.GetUserPages(pagesRet, pPropSheetData)
        Catch ex As Exception
            Throw New CancelRuleException()
        End Try
    End Sub

#End Region ' Public Overrides

#Region "Validation"

    ''' <summary>
    ''' Looks up the main-table row for a purlin by section name (column 2), the manufacturer name
    ''' (column 3) and column 11 equal to 1, after resetting the current key to -1. Callers treat a
    ''' result above 0 as a match.
    ''' </summary>
    Private Function ValidateSinglePurlin(PurlinMem As StraightBeam) As Object
        m_MainSupportTable.SetCurrent("AstorRules." & SUPPORT_TBL_MAIN)
        m_MainSupportTable.SetCurrentKey(-1)
        m_MainSupportTable.AddSearchCriteria(2, PurlinMem.getProfType().getSectionName())
        m_MainSupportTable.AddSearchCriteria(3, m_ManufacturerString)
        m_MainSupportTable.AddSearchCriteria(11, 1)
        Return m_MainSupportTable.Search()
    End Function

    ''' <summary>
    ''' Runs its checks in a fixed order, each only when all earlier ones passed, so DiaDisplay
    ''' holds the lead text plus at most one reason. It compares the m_Purlin1Height,
    ''' m_Purlin2Height and cleat fields rather than reading the parameters, so callers must fill
    ''' those first, as Query and ValidateMembers do.
    ''' </summary>
    Private Function ValidateTwoPurlins(Purlin1 As StraightBeam, purlin2 As StraightBeam, ByRef DiaDisplay As String, ByRef DiaCaption As String) As Boolean
        Dim isValid As Boolean = True

        DiaDisplay = GeneralHelpers.DatabaseUtilities.GetGUIString(THE_SELECTED_MEMBERS)
        DiaCaption = GeneralHelpers.DatabaseUtilities.GetGUIString(INVALID_SELECTION_SET)

        If isValid AndAlso Not IsParallel(Purlin1, purlin2) Then
            DiaDisplay = DiaDisplay & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(ARE_NOT_PARALLEL)
            isValid = False
        End If

        ' Heights come from the support table and are compared exactly, so purlins must share the
        ' same table value.
        If isValid AndAlso m_Purlin1Height <> m_Purlin2Height Then
            DiaDisplay = DiaDisplay & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(PURLINS_NOT_SAME_DEPTH)
            isValid = False
        End If

        If isValid Then
            Dim biSectVect As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
            ' For purlins pitched symmetrically, Z axes (0, 0.6, 0.8) and (0, -0.6, 0.8) sum to
            ' (0, 0, 1.6), which normalises to vertical and passes; unequal pitches tilt the
            ' bisector and fail.
            GetBiSectVect(Purlin1, purlin2, biSectVect, 3)

            Dim vertVect As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
            vertVect.x = 0
            vertVect.y = 0
            vertVect.z = 1

            biSectVect.Normalize()
            If Not biSectVect.IsCodirectionalWith(vertVect) Then
                DiaDisplay = DiaDisplay & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(PURLINS_NOT_SAME_PITCH)
                isValid = False
            End If

            ' The same test on the Y axes rejects purlins whose profiles are not turned
            ' symmetrically about the apex.
            GetBiSectVect(Purlin1, purlin2, biSectVect, 2)
            If isValid AndAlso Not biSectVect.IsCodirectionalWith(vertVect) Then
                DiaDisplay = DiaDisplay & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(PURLINS_NOT_VALID_ORIENTATION)
                isValid = False
            End If

            If isValid Then
                Dim refPt1 As DSCGEOMCOMLib.Point3d
                Dim refPt2 As DSCGEOMCOMLib.Point3d
                Dim refPlane As DSCGEOMCOMLib.plane

                ' BeamRefAxis fills its vector argument, as IsParallel relies on, so biSectVect
                ' becomes the purlin run direction from here on.
                refPt1 = Purlin1.BeamRefAxis(eProfRefAxis.kUpperLeft, biSectVect)
                refPt2 = purlin2.BeamRefAxis(eProfRefAxis.kUpperLeft, biSectVect)

                ' The offset between the upper-left edges, with its along-run part removed by the
                ' projection, must have no vertical component above 0.0001; otherwise the purlins
                ' are rejected as wrongly positioned.
                Dim diffVect As DSCGEOMCOMLib.Vector3d = refPt1.Subtract(refPt2)
                refPlane = New DSCGEOMCOMLib.planeClass()
                refPlane.CreateFromPointAndNormal(refPt1, biSectVect)
                diffVect.Project(refPlane)
                diffVect.Normalize()

                If Math.Abs(diffVect.DotProduct(vertVect)) > 0.0001 Then
                    DiaDisplay = DiaDisplay & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(PURLINS_POSITION_ARE_INCORRECT)
                    isValid = False
                End If
            End If
        End If

        ' CompareTo is an exact, case-sensitive comparison, so the cleat standards must match as
        ' stored.
        If isValid AndAlso m_Purlin1Cleat.CompareTo(m_Purlin2Cleat) <> 0 Then
            DiaDisplay = DiaDisplay & Environment.NewLine & GeneralHelpers.DatabaseUtilities.GetGUIString(ARE_NOT_SAME_STDS)
            isValid = False
        End If

        Return isValid
    End Function

    ''' <summary>
    ''' Adds the chosen axis of each purlin's start CS (1 for X, 2 for Y, 3 for Z, anything else X)
    ''' after SetMirrCS and returns the normalised sum in Vect.
    ''' </summary>
    Private Sub GetBiSectVect(Purlin1 As StraightBeam, purlin2 As StraightBeam, ByRef Vect As DSCGEOMCOMLib.Vector3d, AxisType As Integer)
        Dim biSect As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        Dim axis1 As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        Dim axis2 As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()

        Dim startCS1 As DSCGEOMCOMLib.CS3d = New DSCGEOMCOMLib.CS3dClass()
        startCS1 = Purlin1.getSysCSStart()
        GeometryHelpers.SetMirrCS(Purlin1, startCS1)

        Dim startCS2 As DSCGEOMCOMLib.CS3d = New DSCGEOMCOMLib.CS3dClass()
        startCS2 = purlin2.getSysCSStart()
        GeometryHelpers.SetMirrCS(purlin2, startCS2)

        Select Case AxisType
            Case 1
                axis1 = startCS1.XAxis
                axis2 = startCS2.XAxis
            Case 2
                axis1 = startCS1.YAxis
                axis2 = startCS2.YAxis
            Case 3
                axis1 = startCS1.ZAxis
                axis2 = startCS2.ZAxis
            Case Else
                axis1 = startCS1.XAxis
                axis2 = startCS2.XAxis
        End Select

        biSect = axis1.Add(axis2)
        biSect.Normalize()
        Vect.setFrom(biSect)
    End Sub

    ''' <summary>
    ''' Repeats the Query checks on the stored inputs so CreateObjects rejects a joint whose members
    ''' no longer qualify; it also reads thicknesses (column 5), which Query does not. The
    ''' design-system property chooses whether inputs from index 2 are treated as rafters or ties.
    ''' </summary>
    Private Sub ValidateMembers()
        Try
            Dim errMsg As String = ""
            Dim errCaption As String = ""

            errMsg = GeneralHelpers.DatabaseUtilities.GetGUIString(83052) & " " & m_Purlin1.getProfType().getRunname() & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(NOT_VALID_FOR_THIS_MACRO)
            Dim key As Object = ValidateSinglePurlin(m_Purlin1)
            If Not key > 0 Then
                Throw New Exception(errMsg)
            End If
            m_MainSupportTable.SetCurrentKey(key)
            m_Purlin1Height = CDbl(m_MainSupportTable.GetAt(4))
            m_Purlin1Thk = CDbl(m_MainSupportTable.GetAt(5))
            m_Purlin1Cleat = CStr(m_MainSupportTable.GetAt(13))

            errMsg = GeneralHelpers.DatabaseUtilities.GetGUIString(83053) & " " & m_Purlin2.getProfType().getRunname() & " " & GeneralHelpers.DatabaseUtilities.GetGUIString(NOT_VALID_FOR_THIS_MACRO)
            key = ValidateSinglePurlin(m_Purlin2)
            If Not key > 0 Then
                Throw New Exception(errMsg)
            End If
            m_MainSupportTable.SetCurrentKey(key)
            m_Purlin2Height = CDbl(m_MainSupportTable.GetAt(4))
            m_Purlin2Thk = CDbl(m_MainSupportTable.GetAt(5))
            m_Purlin2Cleat = CStr(m_MainSupportTable.GetAt(13))

            If Not ValidateTwoPurlins(m_Purlin1, m_Purlin2, errMsg, errCaption) Then
                Throw New Exception(errMsg)
            End If

            If Me.Item(JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSNotExist Then
                m_Rafter1 = ThisJoint.InputObjects(2)
                m_Rafter2 = ThisJoint.InputObjects(3)
                If Not IsParallel(m_Rafter1, m_Rafter2) Then
                    Throw New Exception(GeneralHelpers.DatabaseUtilities.GetGUIString(RAFTERS_NOT_PARALLEL))
                End If
            Else
                ' Every input after the two purlins counts as a tie; a nonzero count stops
                ' CreateHoles from cutting holes.
                m_NoOfTies = ThisJoint.InputObjects.Count - 2
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Compares the system-axis directions that BeamRefAxis writes into the vector arguments.
    ''' </summary>
    Private Function IsParallel(Member1 As IStraightBeam, Member2 As IStraightBeam) As Boolean
        Dim result As Boolean

        Dim vect1 As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        Member1.BeamRefAxis(eProfRefAxis.kSysSys, vect1)

        Dim vect2 As DSCGEOMCOMLib.Vector3d
        vect2 = New DSCGEOMCOMLib.Vector3dClass()
        Member2.BeamRefAxis(eProfRefAxis.kSysSys, vect2)

        If Not vect1.IsParallelWith(vect2) Then
            result = False
        Else
            result = True
        End If

        Return result
    End Function

#End Region ' Validation

#Region "Support Tables"

    ''' <summary>
    ''' Resolves the tie data through a chain of tables. The main row gives the cleat standard,
    ''' gauge lines and a factor (column 14). The standards row for that cleat with "Roof_Apex_Tie"
    ''' and "Restrained" gives a key prefix (column 5) and a second factor (column 4). For example,
    ''' prefix "A" with factors 2 and 3 gives the ties key "A_6".
    ''' </summary>
    Private Sub ReadValuesFromSPTTable()
        m_MainSupportTable.AddSearchCriteria(2, m_Purlin1.getProfType().getSectionName())
        Dim searchKey As Object = m_MainSupportTable.Search()

        Dim cleatStd As String
        Dim mainFactor As Integer
        Dim stdsTable As OdbcTable
        Dim tieKey As String
        Dim stdFactor As Integer
        Dim tiesTable As OdbcTable
        Dim sectionsTable As OdbcTable

        Try
            m_MainSupportTable.SetCurrentKey(searchKey)
        Catch ex As COMException
            Throw
        End Try

        cleatStd = CStr(m_MainSupportTable.GetAt(13))
        m_GaugeLine1 = CDbl(m_MainSupportTable.GetAt(7))
        m_GaugeLine2 = CDbl(m_MainSupportTable.GetAt(8))
        mainFactor = CInt(m_MainSupportTable.GetAt(14))

        stdsTable = New OdbcTableClass()
        stdsTable.SetCurrent("AstorRules." & SUPPORT_TBL_STDS)
        stdsTable.AddSearchCriteria(1, cleatStd)
        stdsTable.AddSearchCriteria(2, "Roof_Apex_Tie")
        stdsTable.AddSearchCriteria(3, "Restrained")
        searchKey = stdsTable.Search()

        Try
            stdsTable.SetCurrentKey(searchKey)
            tieKey = CStr(stdsTable.GetAt(5))
        Catch ex As COMException
            Throw
        End Try

        stdFactor = CInt(stdsTable.GetAt(4))
        tieKey &= "_" & CStr(mainFactor * stdFactor)

        tiesTable = New OdbcTableClass()
        ' The ties row supplies hole shape, counts, pitch, reference factor and bolt diameter, and
        ' its column 1 is the key into the sections table.
        tiesTable.SetCurrent("AstorRules." & SUPPORT_TBL_TIES)
        tiesTable.SetCurrentKey(tieKey)
        m_HoleShape = CStr(tiesTable.GetAt(6))
        m_NoOfHolesColumn = CInt(tiesTable.GetAt(7))
        m_NoOfGaugeLine = CInt(tiesTable.GetAt(8))
        m_PitchHolesColumn = CDbl(tiesTable.GetAt(9))
        m_PointRefFactor = CDbl(tiesTable.GetAt(14))
        m_BoltDia = CDbl(tiesTable.GetAt(20))

        sectionsTable = New OdbcTableClass()
        sectionsTable.SetCurrent("AstorRules." & SUPPORT_TBL_SECTIONS)
        sectionsTable.SetCurrentKey(tiesTable.GetAt(1))
        ' The section name and class read here are what CreateOneTie passes to CreateStraightBeam.
        m_TieSectionName = CStr(sectionsTable.GetAt(1))
        m_TieSectionClass = CStr(sectionsTable.GetAt(2))
    End Sub

#End Region ' Support Tables

#Region "Geometry"

    ''' <summary>
    ''' Builds a frame on each purlin with X along the rafter direction, Y pointing down the
    ''' purlin's original Z, and Z along the run, with purlin 2's Z reversed so the frames face each
    ''' other. The third input object supplies the direction, and GetOuterCS fills purlinEnd so X
    ''' can be flipped to point the right way.
    ''' </summary>
    Private Sub CalcPurlinCSs()
        Dim rafter As StraightBeam = ThisJoint.InputObjects(2)
        Dim purlinEnd As BeamEnd

        rafter.GetOuterCS(m_Purlin1, purlinEnd)

        ' Purlin 1 coordinate system
        m_Purlin1CS = m_Purlin1.getSysCSStart()
        GeometryHelpers.SetMirrCS(m_Purlin1, m_Purlin1CS)

        Dim purlinZ As DSCGEOMCOMLib.Vector3d = m_Purlin1CS.ZAxis

        Dim rafterDir As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        Dim rafterPt As DSCGEOMCOMLib.Point3d
        rafterPt = rafter.BeamRefAxis(eProfRefAxis.kSysSys, rafterDir)

        Dim purlinPlane As DSCGEOMCOMLib.plane = New DSCGEOMCOMLib.planeClass()
        purlinPlane.CreateFromPointAndNormal(rafterPt, purlinZ)
        rafterDir.Project(purlinPlane)
        rafterDir.Normalize()
        If purlinEnd = BeamEnd.kBeamEnd Then
            rafterDir.Multiply(-1)
        End If

        ' The original Y axis is copied before the frame is overwritten, because SetPurlinOrigin
        ' needs it as the direction for intersecting with the purlin body.
        Dim purlin1YAxis As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        purlin1YAxis.setFrom(m_Purlin1CS.YAxis)

        Dim newYAxis1 As DSCGEOMCOMLib.Vector3d = m_Purlin1CS.ZAxis
        newYAxis1.Multiply(-1)

        rafterDir.Normalize()
        newYAxis1.Normalize()

        ' Z = X × Y keeps purlin 1's frame right-handed.
        Dim newZAxis As DSCGEOMCOMLib.Vector3d = rafterDir.CrossProduct(newYAxis1)
        newZAxis.Normalize()

        m_Purlin1CS.XAxis = rafterDir
        m_Purlin1CS.YAxis = newYAxis1
        m_Purlin1CS.ZAxis = newZAxis

        ' Purlin 2 coordinate system
        m_Purlin2CS = m_Purlin2.getSysCSStart()
        GeometryHelpers.SetMirrCS(m_Purlin2, m_Purlin2CS)

        Dim purlin2YAxis As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        purlin2YAxis.setFrom(m_Purlin2CS.YAxis)

        Dim newYAxis2 As DSCGEOMCOMLib.Vector3d = m_Purlin2CS.ZAxis
        newYAxis2.Multiply(-1)

        ' Purlin 2's Z is the reverse of purlin 1's, so a position +p on purlin 1 matches -p on
        ' purlin 2; CreateTies and CalcTiePositions negate the move vector for that reason.
        newZAxis.setFrom(m_Purlin1CS.ZAxis)
        newZAxis.Multiply(-1)

        m_Purlin2CS.YAxis = newYAxis2
        m_Purlin2CS.ZAxis = newZAxis

        newZAxis = newYAxis2.CrossProduct(newZAxis)
        newZAxis.Normalize()
        m_Purlin2CS.XAxis = newZAxis

        ' Make both systems face the rafter side
        Dim outerZ1 As DSCGEOMCOMLib.Vector3d = rafter.GetOuterCS(m_Purlin1, purlinEnd).ZAxis
        Dim outerZ2 As DSCGEOMCOMLib.Vector3d = rafter.GetOuterCS(m_Purlin2, purlinEnd).ZAxis

        Dim sumY As DSCGEOMCOMLib.Vector3d = newYAxis1.Add(newYAxis2)
        sumY.Normalize()

        ' If the combined Y direction does not lean more toward purlin 1's outer Z than toward
        ' purlin 2's, both frames turn half a revolution about Y, which flips X and Z while
        ' keeping Y.
        If Not (sumY.DotProduct(outerZ1) > sumY.DotProduct(outerZ2)) Then
            m_Purlin1CS.RotateCSAroundY(Math.PI)
            m_Purlin2CS.RotateCSAroundY(Math.PI)
        End If

        ' For example, a hole column pitch of 70 gives an offset of 35 along Z, negated when
        ' placement is not "Left".
        m_OffsetVector.setFrom(m_Purlin1CS.ZAxis)
        m_OffsetVector.Normalize()
        m_OffsetVector.Multiply(0.5 * m_PitchHolesColumn)
        m_OffsetVector.Multiply(m_OffsetFactor)

        SetPurlinOrigin(m_Purlin1CS, purlin1YAxis, m_Purlin1, m_Purlin1Thk)
        ' Purlin 2's origin is seeded from purlin 1's because SetPurlinOrigin builds its
        ' projection plane through the current origin.
        m_Purlin2CS.Origin = m_Purlin1CS.Origin
        SetPurlinOrigin(m_Purlin2CS, purlin2YAxis, m_Purlin2, m_Purlin2Thk)
    End Sub

    ''' <summary>
    ''' Starts from the lower-right reference axis point moved by half the vector BeamRefAxis
    ''' returns, then moves it along the frame Y by -GaugeLine1 + BoltDia/2 + 2; for example, 50 and
    ''' 12 give -42. It then intersects a line along AxisVect with the purlin body and projects the
    ''' hit onto the plane normal to the frame Z. Finally it moves along Y by GaugeLine2/2 +
    ''' BoltDia/2 + 2 (60 and 12 give 38) and back along AxisVect by the thickness.
    ''' </summary>
    Private Sub SetPurlinOrigin(ByRef PurlinCS As DSCGEOMCOMLib.CS3d, AxisVect As DSCGEOMCOMLib.Vector3d, Purlin As IStraightBeam, PurlinThk As Double)
        Dim moveVect As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        Dim purlinPlane As DSCGEOMCOMLib.plane = New DSCGEOMCOMLib.planeClass()
        purlinPlane.CreateFromPointAndNormal(PurlinCS.Origin, PurlinCS.ZAxis)

        Dim originPt As DSCGEOMCOMLib.Point3d
        Dim refPt As DSCGEOMCOMLib.Point3d = Purlin.BeamRefAxis(eProfRefAxis.kLowerRight, moveVect)

        moveVect.Multiply(0.5)
        refPt.Add(moveVect)

        moveVect.setFrom(PurlinCS.YAxis)
        moveVect.Multiply(-1 * m_GaugeLine1 + m_BoltDia * 0.5 + 2)
        refPt.Add(moveVect)

        originPt = New DSCGEOMCOMLib.Point3dClass()
        GeometryHelpers.IntersectionOfAxisAndBody(refPt, AxisVect, Purlin, originPt, eBodyContext.kNormalBody, True, False)
        originPt.orthoProject(purlinPlane)

        moveVect.Normalize()
        moveVect.Multiply(0.5 * m_GaugeLine2 + m_BoltDia * 0.5 + 2)
        originPt.Add(moveVect)

        moveVect.setFrom(AxisVect)
        moveVect.Normalize()
        moveVect.Multiply(PurlinThk * -1)
        originPt.Add(moveVect)

        PurlinCS.Origin = originPt
    End Sub

    ''' <summary>
    ''' Fills m_TiePositions in purlin 1's local Z. On the rafter path both frames are first moved
    ''' along Z to rafter 1, with purlin 2 moved by the negated vector because its Z is reversed.
    ''' Rafter 2's local z then gives the signed span. For example, z = -3000 gives direction -1 and
    ''' span 3000, so MidSpan yields -1500 and ThirdSpan yields -1000 and -2000.
    ''' </summary>
    Private Sub CalcTiePositions()
        m_TiePositions.Clear()
        If Me.Item(JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSNotExist Then
            Dim span As Double
            Dim rafterPt1 As DSCGEOMCOMLib.Point3d
            Dim rafterDir As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
            Dim direction As Double
            Dim thirdSpan As Double

            rafterPt1 = m_Rafter1.BeamRefAxis(eProfRefAxis.kSysSys, rafterDir)
            Dim rafterPt2 As DSCGEOMCOMLib.Point3d = m_Rafter2.BeamRefAxis(eProfRefAxis.kSysSys, rafterDir)

            rafterPt1.TransformBy(m_Purlin1CS.Matrix3d.Inverse)
            ' TranslateCS takes a local-frame vector here, as the inverse transforms in CreateTies
            ' also show, so (0, 0, z) slides the origin along the purlin run.
            rafterDir.Create(0, 0, rafterPt1.z)
            m_Purlin1CS.TranslateCS(rafterDir)
            rafterDir.Multiply(-1)
            m_Purlin2CS.TranslateCS(rafterDir)

            rafterPt2.TransformBy(m_Purlin1CS.Matrix3d.Inverse)
            span = rafterPt2.z
            direction = Math.Abs(span) / span
            span = Math.Abs(span)

            Me.Item(J1_TIE_SETOUT_3_USER_DEFINED).Value = 0

            ' A value other than the three listed adds no positions, so no ties are created.
            Select Case Me.Item(J1_TIE_POSITIONS).Value
                Case "MidSpan"
                    m_TiePositions.Add(span * direction / 2)
                Case "ThirdSpan"
                    thirdSpan = span * direction / 3
                    m_TiePositions.Add(thirdSpan * 1)
                    m_TiePositions.Add(thirdSpan * 2)
                Case "UserDefined"
                    Dim setOut As Double = 0
                    ' Set-out 1 must lie strictly between 0 and the span for any tie. With span
                    ' 3000 and set-outs 1000 and 800, ties go at 1000 and 1800 (signed), and
                    ' SettingOut3 becomes 1200. The second tie needs set-out 2 above 0 and the sum
                    ' below the span; the sum is subtracted for SettingOut3 even when the second
                    ' tie is skipped.
                    If Me.Item(J1_TIE_SETOUT_1_USER_DEFINED).Value < span And Me.Item(J1_TIE_SETOUT_1_USER_DEFINED).Value > 0 Then
                        setOut = CDbl(Me.Item(J1_TIE_SETOUT_1_USER_DEFINED).Value)
                        m_TiePositions.Add(setOut * direction)
                        setOut = setOut + Me.Item(J1_TIE_SETOUT_2_USER_DEFINED).Value
                        If Me.Item(J1_TIE_SETOUT_2_USER_DEFINED).Value > 0 And setOut < span Then
                            m_TiePositions.Add(setOut * direction)
                        End If
                    End If
                    Me.Item(J1_TIE_SETOUT_3_USER_DEFINED).Value = span - setOut
            End Select
        Else
            Dim i As Integer
            Dim tiePt As DSCGEOMCOMLib.Point3d
            Dim tieDir As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()

            ' Existing-tie path: each tie's reference point is brought into purlin 1's frame, and
            ' its local z becomes a position; the frames are not moved in this branch.
            For i = 2 To ThisJoint.InputObjects.Count - 1
                tiePt = ThisJoint.InputObjects(i).BeamRefAxis(eProfRefAxis.kSysSys, tieDir)
                tiePt.TransformBy(m_Purlin1CS.Matrix3d.Inverse)
                m_TiePositions.Add(tiePt.z)
            Next
        End If
    End Sub

#End Region ' Geometry

#Region "Construction"

    ''' <summary>
    ''' For each position, builds two end ties and a centre tie welded together. In the existing-tie
    ''' case both frames are first shifted by m_OffsetVector, converted into each frame's local
    ''' coordinates because TranslateCS works locally.
    ''' </summary>
    Private Sub CreateTies()
        Dim moveVect As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()

        If Me.Item(JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSExist Then
            moveVect.setFrom(m_OffsetVector)
            moveVect.TransformBy(m_Purlin1CS.Matrix3d.Inverse)
            m_Purlin1CS.TranslateCS(moveVect)

            moveVect.setFrom(m_OffsetVector)
            moveVect.TransformBy(m_Purlin2CS.Matrix3d.Inverse)
            m_Purlin2CS.TranslateCS(moveVect)
        End If

        Dim tie1 As StraightBeam
        Dim tie2 As StraightBeam
        Dim centreTie As StraightBeam
        Dim startPt1 As DSCGEOMCOMLib.Point3d = New DSCGEOMCOMLib.Point3dClass()
        Dim startPt2 As DSCGEOMCOMLib.Point3d = New DSCGEOMCOMLib.Point3dClass()
        Dim tieWeld As Weld
        Dim weldRole As Role = ConstructionHelpers.ConstructRole(MODEL_ROLE_WELDS, eClassType.kWeldPointClass, False)
        m_HoleRole = ConstructionHelpers.ConstructRole(MODEL_ROLE_HOLES, eClassType.kNoClass, False)
        Dim tiePos As Object

        Dim tieCS1 As DSCGEOMCOMLib.CS3d = New DSCGEOMCOMLib.CS3dClass()
        Dim tieCS2 As DSCGEOMCOMLib.CS3d = New DSCGEOMCOMLib.CS3dClass()
        Dim xVect As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()

        ' The tie frames start as copies of the purlin frames; the origins are reset from the
        ' purlin frames on every pass, so shifts made by CreateHoles do not carry over to the next
        ' position.
        tieCS1.XAxis = m_Purlin1CS.XAxis
        tieCS1.YAxis = m_Purlin1CS.YAxis
        tieCS1.ZAxis = m_Purlin1CS.ZAxis
        tieCS1.Origin = m_Purlin1CS.Origin

        tieCS2.XAxis = m_Purlin2CS.XAxis
        tieCS2.YAxis = m_Purlin2CS.YAxis
        tieCS2.ZAxis = m_Purlin2CS.ZAxis
        tieCS2.Origin = m_Purlin2CS.Origin

        Dim tieObjs As AstObjectsArr
        Dim tieCount As Integer = 0

        For Each tiePos In m_TiePositions
            tieCount += 1

            ' Each set gets its own role, such as "Cold_Rolled_Acc#2" for the second position, and
            ' CreateOneTie uses this current m_TieRole.
            m_TieRole = ConstructionHelpers.ConstructRole(CStr(Me.Item(JS_MODEL_ROLE_TIE).Value & "#" & tieCount), eClassType.kBeamStraightClass, False)
            Common.EnableBeamAttributes(m_TieRole)

            tieObjs = ThisJoint.CreateObjectsArray()

            tieCS1.Origin = m_Purlin1CS.Origin
            ' Purlin 1 moves by +pos and purlin 2 by -pos, matching the reversed Z of purlin 2's
            ' frame.
            moveVect.Create(0, 0, CDbl(tiePos))
            tieCS1.TranslateCS(moveVect)
            ' CreateHoles takes the CS ByRef and shifts it, so the tie end points below sit at the
            ' shifted origins.
            CreateHoles(tieCS1, m_Purlin1)

            tieCS2.Origin = m_Purlin2CS.Origin
            moveVect.Multiply(-1)
            tieCS2.TranslateCS(moveVect)
            CreateHoles(tieCS2, m_Purlin2)

            startPt1.setFrom(tieCS1.Origin)
            startPt2.setFrom(tieCS2.Origin)

            ' Each end tie runs 75 along its frame X from the start point to the shifted origin on
            ' the purlin.
            xVect.setFrom(tieCS1.XAxis)
            xVect.Multiply(75)
            startPt1.Add(xVect)

            xVect.setFrom(tieCS2.XAxis)
            xVect.Multiply(75)
            startPt2.Add(xVect)

            tie1 = CreateOneTie(startPt1, tieCS1, False)
            tieObjs.Add(tie1)
            Common.CreateSagBagBarEndDetail(tie1, BeamEnd.kBeamEnd, m_OutPutObjs)

            tie2 = CreateOneTie(startPt2, tieCS2, False)
            tieObjs.Add(tie2)
            Common.CreateSagBagBarEndDetail(tie2, BeamEnd.kBeamEnd, m_OutPutObjs)

            ' The centre tie runs from end tie 1's start to end tie 2's start, and the weld at
            ' startPt2 joins all three in the shop.
            tieCS2.Origin = startPt2
            centreTie = CreateOneTie(startPt1, tieCS2, True)
            tieObjs.Add(centreTie)

            tieWeld = ThisJoint.CreateWeld(weldRole, eWeldType.kFillet, 0, tieCS2.Origin, tieCS2)
            m_OutPutObjs.Add(tieWeld)
            tieWeld.Connect(tieObjs, eAssembleLocation.kInShop)

            ' Each end tie is mitred against the centre tie so they meet cleanly at the bends.
            CreateShortenOnTies(centreTie, tie2)
            CreateShortenOnTies(centreTie, tie1)
        Next
    End Sub

    ''' <summary>
    ''' Creates a beam from StartPt to CurCS.Origin, oriented by CurCS, using the section from the
    ''' sections table and the current m_TieRole. It copies material, coating, name and commodity
    ''' from the joint properties; only the centre tie is made the main part with the prefix
    ''' property.
    ''' </summary>
    Private Function CreateOneTie(StartPt As DSCGEOMCOMLib.Point3d, CurCS As DSCGEOMCOMLib.CS3d, Optional IsMainPart As Boolean = False) As StraightBeam
        Dim tie As StraightBeam = ThisJoint.CreateStraightBeam(m_TieSectionClass, m_TieSectionName, m_TieRole, StartPt, CurCS.Origin, CurCS)

        tie.SetBeamRefAxis(eProfRefAxis.kMidLeft)
        tie.Material = CStr(Me.Item(JD_TIE_MATERIAL).Value)
        tie.Coating = CStr(Me.Item(JD_TIE_COATING).Value)
        tie.Denotation = CStr(Me.Item(JD_TIE_NAME).Value)

        If IsMainPart Then
            tie.IsMainPart = True
            tie.MainPartPrefix = CStr(Me.Item(JD_TIE_PREFIX).Value)
        End If

        tie.ItemNumber = CStr(Me.Item(JD_TIE_COMMODITY).Value)
        tie.Denotation = CStr(Me.Item(JD_TIE_NAME).Value)

        m_OutPutObjs.Add(tie)

        Return tie
    End Function

    ''' <summary>
    ''' GetMiterCS gives the miter frame and fills cenEnd with the centre tie end that meets EndMem.
    ''' The end tie's start is cut by the plane with the miter Z normal, and the centre end by the
    ''' same plane with the normal reversed, so each keeps the part on its own side.
    ''' </summary>
    Private Sub CreateShortenOnTies(CenMem As StraightBeam, EndMem As StraightBeam)
        Dim miterCS As DSCGEOMCOMLib.CS3d
        Dim cenEnd As BeamEnd
        Dim cutNormal As DSCGEOMCOMLib.Vector3d = New DSCGEOMCOMLib.Vector3dClass()
        Dim shortening As BeamShortening
        Dim cutPlane As DSCGEOMCOMLib.plane

        miterCS = CenMem.GetMiterCS(EndMem, cenEnd)

        cutPlane = New DSCGEOMCOMLib.planeClass()
        cutNormal.setFrom(miterCS.ZAxis)
        cutPlane.CreateFromPointAndNormal(miterCS.Origin, cutNormal)
        shortening = EndMem.addBeamShortening(eBeamEnd.kBeamStart, cutPlane)
        m_OutPutObjs.Add(shortening)

        cutNormal.Multiply(-1)
        cutPlane.CreateFromPointAndNormal(miterCS.Origin, cutNormal)
        shortening = CenMem.addBeamShortening(cenEnd, cutPlane)
        m_OutPutObjs.Add(shortening)
    End Sub

    ''' <summary>
    ''' Cuts holes only when there are no existing ties. A "Round" shape makes a rectangular hole
    ''' pattern and "Square" makes individual rectangular holes, each BoltDia + 2 wide, so 12 gives
    ''' 14. Any other shape cuts nothing. The CS is then always shifted, and because it is ByRef,
    ''' the caller's tie end point moves with it.
    ''' </summary>
    Private Sub CreateHoles(ByRef HoleCS As DSCGEOMCOMLib.CS3d, ByRef curBeam As StraightBeam)
        Dim moveVect As DSCGEOMCOMLib.Vector3d

        If m_NoOfTies <= 0 Then
            HoleCS.ChangeCS2XY()

            Select Case m_HoleShape
                Case "Round"
                    Dim holePattern As Hole = curBeam.CreateHolePattern(m_HoleRole, eHoleType.kRoundHole, ePatternArranger.kRectangularArranger, m_BoltDia + 2, eBeamEnd.kBeamEnd, HoleCS)
                    holePattern.SetRectangularArrangerInfo(m_GaugeLine2, m_PitchHolesColumn, m_NoOfGaugeLine, m_NoOfHolesColumn)
                    m_OutPutObjs.Add(holePattern)
                Case "Square"
                    Dim holes As IAstObjectsArr = CreateASObjects.CreateRectangularHoles(curBeam, HoleCS, m_BoltDia + 2, m_BoltDia + 2, m_NoOfGaugeLine, m_NoOfHolesColumn, m_GaugeLine2, m_PitchHolesColumn)
                    For Each holeObj As IAstObject In holes
                        m_OutPutObjs.Add(holeObj)
                    Next
            End Select

            HoleCS.ChangeCS2XY()
            HoleCS.ChangeCS2XY()
        End If

        moveVect = New DSCGEOMCOMLib.Vector3dClass()
        ' Moves the CS along its local Y by -PointRefFactor × GaugeLine2; for example, 0.5 and 60
        ' give -30.
        moveVect.Create(0, m_PointRefFactor * m_GaugeLine2, 0)
        moveVect.Multiply(-1)
        HoleCS.TranslateCS(moveVect)

        ' The world-space offset vector is converted into the CS's local frame before TranslateCS,
        ' which works in local coordinates.
        moveVect.setFrom(m_OffsetVector)
        moveVect.TransformBy(HoleCS.Matrix3d.Inverse)
        HoleCS.TranslateCS(moveVect)
    End Sub

#End Region ' Construction

End Class
