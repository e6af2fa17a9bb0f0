' Builds a roof restraint system: it reads rafters, an optional eaves beam, purlins and an
' optional ridge beam from the joint inputs, and creates diagonal braces, struts, sag bars and
' eaves ties between the purlins. The constructor registers every joint property with its default.
' CreateMyObjects splits the inputs by the stored counts, looks up purlin and accessory rows in
' database tables, builds a coordinate system with SetupCS and puts the setting-out distances
' along the bay into m_SettingOut. A first brace pass, the eaves ties and a second pass over
' purlin levels then drive shared helper objects. GetUserPages picks dialog pages from the same
' flags.
Imports ASBaseLibrary
Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib
Imports DSCODBCCOMLib

''' <summary>
''' CreateMyObjects produces every geometric result; the other members supply dialogs, filing,
''' export data and the geometry and lookup helpers it calls. Properties are read and written
''' through Me(name).Value. Values computed in one run, such as setting-outs, span, flags and the
''' roof system type, therefore stay on the joint and are seen by the next run.
''' </summary>
Public Class RoofAntiSagType1
    Inherits AstRALNELIXRuleBase


#Region "Constants"
    Const NUMBER_OF_ROWS = 3
    ''' <summary>
    ''' Position values are compared with = against these exact strings in CreateMyObjects and
    ''' CantileverValidations. Any other stored text falls into the Else branches, which treat it as
    ''' the right-hand case.
    ''' </summary>
    Const LEFT = "Left"
    Const RIGHT = "Right"
    ''' <summary>
    ''' Each constant is the key registered in the constructor and looked up through Me(key). The
    ''' constant name need not match the key text: P_ET_FIXING_BOLTS_MATERIAL and
    ''' P_EB_FIXING_BOLTS_MATERIAL map to keys ending in Grade. Keys used only once are written
    ''' inline as literals instead.
    ''' </summary>
    Friend Const P_ROOF_SYSTEM_TYPE As String = "RoofSystemType"
    ''' <summary>
    ''' SettingOut1 to SettingOut4 are consecutive distances along the bay between restraint rows.
    ''' CreateMyObjects recalculates them from RoofSystemType or from the cantilever stubs, always
    ''' zeroes SettingOut4, and copies the positive ones into m_SettingOut.
    ''' </summary>
    Friend Const P_SETTING_OUT_1 As String = "SettingOut1"
    Friend Const P_SETTING_OUT_2 As String = "SettingOut2"
    Friend Const P_SETTING_OUT_3 As String = "SettingOut3"
    Friend Const P_SETTING_OUT_4 As String = "SettingOut4"
    ''' <summary>
    ''' RoofCondition selects the standard-details key for the accessories standards table, and
    ''' CantileverValidations overwrites it with Cantilever. ValleyCondition is read as an integer
    ''' flag, and only the value 1 counts as a valley.
    ''' </summary>
    Friend Const P_ROOF_CONDITION As String = "RoofCondition"
    Friend Const P_VALLEY_CONDITION As String = "ValleyCondition"
    Friend Const P_RESTRAINT_STAGGER_POSITION As String = "RestraintStaggerPosition"
    Friend Const P_EAVES_TIE_POSITION As String = "EavesTiePosition"
    Friend Const P_EAVES_TIE_TYPE As String = "EavesTieType"
    ''' <summary>
    ''' Comma-separated, 1-based purlin level numbers; level k is the gap between purlin k-1 and
    ''' purlin k, counting purlins from zero. The Std variant is filled from the standards table on
    ''' each run. The plain variant holds the user's list and is rewritten at the end of
    ''' CreateMyObjects without the standard levels.
    ''' </summary>
    Friend Const P_DIAGONAL_BRACE_PURLIN_LEVELS As String = "DiagonalBracePurlinLevels"
    Friend Const P_DIAGONAL_BRACE_PURLIN_LEVELS_STD As String = "DiagonalBracePurlinLevelsStd"
    ''' <summary>
    ''' Cantilever settings. The position chooses the side of the restraint. The offset is
    ''' subtracted from the nearest stub end distance. The type RSType switches the cladding type to
    ''' NonRestrained. The two stub flags are 0/1 results written by CantileverValidations.
    ''' </summary>
    Friend Const P_CANTILEVER_RESTRAINT_POSITION As String = "CantileverPurlinRestraintPosition"
    Friend Const P_CANTILEVER_RESTRAINT_OFFSET As String = "CantileverPurlinRestraintOffset"
    Friend Const P_CANTILEVER_RESTRAINT_TYPE As String = "CantileverPurlinRestraintType"
    Friend Const P_IS_CL_LEFT_STUB As String = "IsCantileverLeftStub"
    Friend Const P_IS_CL_RIGHT_STUB As String = "IsCantileverRightStub"

    ''' <summary>
    ''' Material, coating, name, commodity, model role name and prefix for each family of generated
    ''' parts. Within this class only the role-name entries are read: each is joined to a '#' suffix
    ''' plus level and row digits to build a distinct role.
    ''' </summary>
    Friend Const P_SAGBAR_MATERIAL As String = "SagBarMaterial"
    Friend Const P_SAGBAR_COATING As String = "SagBarCoating"
    Friend Const P_SAGBAR_NAME As String = "SagBarName"
    Friend Const P_SAGBAR_COMMODITY As String = "SagBarCommodity"
    Friend Const P_SAGBAR_ROLE_NAME As String = "SagBarModelRoleName"
    Friend Const P_SAGBAR_PREFIX As String = "SagBarPrefix"
    Friend Const P_EAVES_TIE_MATERIAL As String = "EavesTieMaterial"
    Friend Const P_EAVES_TIE_COATING As String = "EavesTieCoating"
    Friend Const P_EAVES_TIE_NAME As String = "EavesTieName"
    Friend Const P_EAVES_TIE_COMMODITY As String = "EavesTieCommodity"
    Friend Const P_EAVES_TIE_ROLE_NAME As String = "EavesTieModelRoleName"
    Friend Const P_EAVES_TIE_PREFIX As String = "EavesTiePrefix"
    Friend Const P_ET_CLEAT_MATERIAL As String = "ETRestraintBracketMaterial"
    Friend Const P_ET_CLEAT_COATING As String = "ETRestraintBracketCoating"
    Friend Const P_ET_CLEAT_NAME As String = "ETRestraintBracketName"
    Friend Const P_ET_CLEAT_COMMODITY As String = "ETRestraintBracketCommodity"
    Friend Const P_ET_CLEAT_ROLE_NAME As String = "ETRestraintBracketModelRoleName"
    Friend Const P_ET_CLEAT_PREFIX As String = "ETRestraintBracketPrefix"

    ''' <summary>
    ''' Bolt settings for the eaves tie and its bracket. Each group's role-name property becomes a
    ''' separate bolt role in CreateMyObjects.
    ''' </summary>
    Friend Const P_ET_FIXING_BOLTS_TYPE As String = "EavesTieFixingBoltsType"
    Friend Const P_ET_FIXING_BOLTS_MATERIAL As String = "EavesTieFixingBoltsGrade"
    Friend Const P_ET_FIXING_BOLTS_ASSEMBLY As String = "EavesTieFixingBoltsAssembly"
    Friend Const P_ET_FIXING_BOLTS_COATING As String = "EavesTieFixingBoltsCoating"
    Friend Const P_ET_FIXING_BOLTS_ROLE_NAME As String = "EavesTieFixingBoltsModelRoleName"

    Friend Const P_EB_FIXING_BOLTS_TYPE As String = "ETRestraintBracketFixingBoltsType"
    Friend Const P_EB_FIXING_BOLTS_MATERIAL As String = "ETRestraintBracketFixingBoltsGrade"
    Friend Const P_EB_FIXING_BOLTS_ASSEMBLY As String = "ETRestraintBracketFixingBoltsAssembly"
    Friend Const P_EB_FIXING_BOLTS_COATING As String = "ETRestraintBracketFixingBoltsCoating"
    Friend Const P_EB_FIXING_BOLTS_ROLE_NAME As String = "ETRestraintBracketFixingBoltsModelRoleName"
    ''' <summary>
    ''' FirstRafter, SecondRafter and Purlin receive the profile-type keys of the first two rafters
    ''' and the first purlin on every run. They are registered with template-matching modes:
    ''' web/flange for the rafters, orientation for the purlin.
    ''' </summary>
    Friend Const P_FIRST_RAFTER As String = "FirstRafter"
    Friend Const P_SECOND_RAFTER As String = "SecondRafter"
    Friend Const P_PURLIN As String = "Purlin"
    Friend Const P_TYPE As String = "Type"
    ''' <summary>
    ''' These counts define how ThisJoint.InputObjects is split: rafters first, then eaves beams,
    ''' then purlins, then ridge beams, each block as long as its count. NumberOfPurlins is later
    ''' overwritten with the number of purlins actually collected.
    ''' </summary>
    Friend Const P_NUMBER_OF_PURLINS As String = "NumberOfPurlins"
    Friend Const P_IS_EAVES_BEAM As String = "IsEavesBeam"
    Friend Const P_IS_RIDGE_EAVES_BEAM As String = "IsRidgeEavesBeam"
    Friend Const P_IS_CANTILEVER As String = "IsCantilever"
    ''' <summary>
    ''' RoofBaySpan is derived, not entered. SetupCS measures it between the rafters, and
    ''' CantileverValidations replaces it with SettingOut1 + SettingOut2.
    ''' </summary>
    Friend Const P_ROOF_BAY_SPAN As String = "RoofBaySpan"
    Friend Const P_NUMBER_OF_EAVESBEAMS As String = "NumberOfEavesBeams"
    Friend Const P_NUMBER_OF_RIDGEBEAMS As String = "NumberOfRidgeEavesBeams"
    Friend Const P_NUMBER_OF_RAFTERS As String = "NumberOfRafters"
    Friend Const P_DBSTRUT_TYPE As String = "DBStrutType"

#End Region

#Region "Member variables"
    ''' <summary>
    ''' Absolute distances from the rafter to the nearest stub end on each side, measured by
    ''' CantileverValidations in the rotated rafter frame.
    ''' </summary>
    Private m_LeftStubEndDistance As Single
    Private m_RightStubEndDistance As Single
    ''' <summary>
    ''' The nearest stub end distance on the chosen side minus the cantilever restraint offset. It
    ''' is written into the setting-out opposite the 999999 value.
    ''' </summary>
    Private m_CantileverStrutOffset As Double
    Private m_SupportTableName As String
    ''' <summary>
    ''' A resource id, not text. It is passed to DatabaseUtilities.GetUPSString for message box
    ''' titles and assigned to the dialog title and prompt.
    ''' </summary>
    Private m_JointDialogCaption As Long
    ''' <summary>
    ''' Compacted setting-out distances. CreateMyObjects copies each positive SettingOut value in
    ''' order, so indices 0 to IntI hold the IntI + 1 positive values. Row r sits at the sum of
    ''' entries 0..r. The loops read both m_SettingOut(r) and m_SettingOut(r + 1), which is why four
    ''' slots exist although at most three values are positive.
    ''' </summary>
    Private m_SettingOut() As Double = New Double(3) {}
    ''' <summary>
    ''' Used directly as loop counters in CreateMyObjects, so after a loop each holds the last value
    ''' reached. LevelCount reads m_LevelCount to supply the failing level shown in the brace
    ''' message.
    ''' </summary>
    Private m_LevelCount As Integer
    Private m_RowCount As Integer = 0
    Private m_Rafter1 As StraightBeam
    Private m_Rafter2 As StraightBeam
    ''' <summary>
    ''' Becomes True only when the DDBFixingOffset branch in CreateMyObjects runs. It is handed to
    ''' the diagonal brace helper as FourHolesMayReqd.
    ''' </summary>
    Private m_4HolesMayReqd As Boolean = False
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Registers every joint property with its default value and persistency flags, and attaches
    ''' NonNegativeValidation to the distances the user enters. The defaults give a Standard roof
    ''' system, Left restraint stagger (hence eaves ties on the right) and flat-bar eaves ties.
    ''' </summary>
    Sub New()
        IsRoof = True
        ' Stored once here. CreateMyObjects names its tables directly rather than reading this
        ' field.
        m_SupportTableName = "UK_SPT_ColdRolledAccessories"
        With JointProperties
            ' CreateMyObjects recognises Standard, MidSpan, ThirdSpan, QuarterSpan and
            ' UserDefined. CantileverValidations sets None, which matches no branch and so leaves
            ' the cantilever setting-outs untouched. Standard may be replaced by MidSpan when the
            ' span table gives no split.
            .Add(P_ROOF_SYSTEM_TYPE, "Standard", ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            ' Only UserDefined keeps these user values, and then SettingOut3 is derived as span
            ' minus SettingOut1 minus SettingOut2. Every other system type overwrites them.
            .Add(P_SETTING_OUT_1, 1000, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            .Add(P_SETTING_OUT_2, 0.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            .Add(P_SETTING_OUT_3, 0.0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_SETTING_OUT_4, 0.0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)

            .Add(P_ROOF_CONDITION, "Standard", ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            .Add(P_VALLEY_CONDITION, 0, ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            ' Restrained or NonRestrained. It is the third search criterion in the standards
            ' table, and it is forced from the cantilever restraint type when RoofCondition is
            ' Cantilever.
            .Add("CladdingType", "Restrained", ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            .Add(P_RESTRAINT_STAGGER_POSITION, LEFT, ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            ' StrutType and DBStrutType are filled from the standards table on each run. The
            ' values compared later are RS, VS and SB.
            .Add("StrutType", "", ePersistency.Persistent, 1, , False, False)
            .Add(P_DBSTRUT_TYPE, "", ePersistency.Persistent, 1, , False, False)
            .Add(P_EAVES_TIE_POSITION, RIGHT, ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            .Add(P_EAVES_TIE_TYPE, "EavesTieFB", ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            .Add(P_DIAGONAL_BRACE_PURLIN_LEVELS, "", ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            .Add(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD, "", ePersistency.Persistent Or ePersistency.Design, 1, , False, False)

            .Add("TopFixingListTypeLeft", 1, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add("TopFixingListTypeRight", 1, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add("TopFixingLeft", "RigidFix", ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add("TopFixingRight", "RigidFix", ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add("SettingOutXLeft", 35.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            .Add("SettingOutXRight", 35.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            .Add("SettingOutYLeft", 100.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            .Add("SettingOutYRight", 100.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            .Add("TopFixingEqualBothSides", 0, ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            ' Default 100. In the DDB branch it replaces the strut hole pitch, and half of it
            ' becomes the along-X offset of the struts, braces and eaves ties.
            .Add("DDBFixingOffset", 100.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, False, False)

            .Add(P_CANTILEVER_RESTRAINT_POSITION, LEFT, ePersistency.Persistent Or ePersistency.Design, 1, , False, True)
            .Add(P_CANTILEVER_RESTRAINT_OFFSET, 100.0, ePersistency.Persistent Or ePersistency.Design, 1, New NonNegativeValidation, True, True)
            ' Only RSType is tested; any other value gives Restrained cladding in the Cantilever
            ' case.
            .Add(P_CANTILEVER_RESTRAINT_TYPE, "VSType", ePersistency.Persistent Or ePersistency.Design, 1, , True, True)
            .Add(P_IS_CL_LEFT_STUB, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_IS_CL_RIGHT_STUB, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)

            .Add(P_SAGBAR_MATERIAL, "ColdRolled", ePersistency.Persistent, 1, , True, False)
            .Add(P_SAGBAR_COATING, "Zink", ePersistency.Persistent, 1, , True, False)
            .Add(P_SAGBAR_NAME, "", ePersistency.Persistent, 1, , True, False)
            .Add(P_SAGBAR_COMMODITY, "", ePersistency.Persistent, 1, , True, False)
            .Add(P_SAGBAR_ROLE_NAME, "Cold_Rolled_Acc", ePersistency.Persistent Or ePersistency.Design, 1, , True, False)
            .Add(P_SAGBAR_PREFIX, "SB", ePersistency.Persistent, 1, , True, False)
            .Add("StrutMaterial", "ColdRolled", ePersistency.Persistent, 1, , True, False)
            .Add("StrutCoating", "Zink", ePersistency.Persistent, 1, , True, False)
            .Add("StrutName", "", ePersistency.Persistent, 1, , True, False)
            .Add("StrutCommodity", "", ePersistency.Persistent, 1, , True, False)
            .Add("StrutModelRoleName", "Cold_Rolled_Strut", ePersistency.Persistent Or ePersistency.Design, 1, , True, False)
            .Add("RestraintStrutPrefix", "RS", ePersistency.Persistent, 1, , True, False)
            .Add("VerticalStrutPrefix", "VS", ePersistency.Persistent, 1, , True, False)
            .Add("StrutFixingMaterial", "ColdRolled", ePersistency.Persistent, 1, , True, False)
            .Add("StrutFixingCoating", "Zink", ePersistency.Persistent, 1, , True, False)
            .Add("StrutFixingName", "", ePersistency.Persistent, 1, , True, False)
            .Add("StrutFixingCommodity", "", ePersistency.Persistent, 1, , True, False)
            .Add("StrutFixingModelRoleName", "Cold_Rolled_Acc", ePersistency.Persistent Or ePersistency.Design, 1, , True, False)

            .Add("DiagonalBraceMaterial", "ColdRolled", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceCoating", "Zink", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceName", "", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceCommodity", "", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceModelRoleName", "Cold_Rolled_Diag_Tie", ePersistency.Persistent Or ePersistency.Design, 1, , True, False)
            .Add("DiagonalBracePrefix", "DB", ePersistency.Persistent, 1, , True, False)
            ' Used here only as the second format argument of the brace-failure message.
            .Add("MinAngleOfDiagonalBrace", 30, ePersistency.Persistent, 1, , True, False)
            .Add(P_EAVES_TIE_MATERIAL, "ColdRolled", ePersistency.Persistent, 1, , True, False)
            .Add(P_EAVES_TIE_COATING, "Zink", ePersistency.Persistent, 1, , True, False)
            .Add(P_EAVES_TIE_NAME, "", ePersistency.Persistent, 1, , True, False)
            .Add(P_EAVES_TIE_COMMODITY, "", ePersistency.Persistent, 1, , True, False)
            .Add(P_EAVES_TIE_ROLE_NAME, "Cold_Rolled_Tie", ePersistency.Persistent Or ePersistency.Design, 1, , True, False)
            .Add(P_EAVES_TIE_PREFIX, "ET", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_CLEAT_MATERIAL, "ColdRolled", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_CLEAT_COATING, "Zink", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_CLEAT_NAME, "", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_CLEAT_COMMODITY, "", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_CLEAT_ROLE_NAME, "Cold_Rolled_Acc", ePersistency.Persistent Or ePersistency.Design, 1, , True, False)
            .Add(P_ET_CLEAT_PREFIX, "EC", ePersistency.Persistent, 1, , True, False)

            .Add("DiagonalBraceFixingBoltsType", "SET", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceFixingBoltsGrade", "4.6", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceFixingBoltsAssembly", "Standard", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceFixingBoltsCoating", "BZP", ePersistency.Persistent, 1, , True, False)
            .Add("DiagonalBraceFixingBoltsModelRoleName", "Bolt", ePersistency.Persistent, 1, , True, False)

            .Add("StrutBoltsType", "SET", ePersistency.Persistent, 1, , True, False)
            .Add("StrutBoltsGrade", "8.8", ePersistency.Persistent, 1, , True, False)
            .Add("StrutBoltsAssembly", "Standard", ePersistency.Persistent, 1, , True, False)
            .Add("StrutBoltsCoating", "BZP", ePersistency.Persistent, 1, , True, False)
            .Add("StrutBoltsModelRoleName", "Bolt", ePersistency.Persistent, 1, , True, False)


            .Add(P_ET_FIXING_BOLTS_TYPE, "SET", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_FIXING_BOLTS_MATERIAL, "4.6", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_FIXING_BOLTS_COATING, "BZP", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_FIXING_BOLTS_ASSEMBLY, "Standard", ePersistency.Persistent, 1, , True, False)
            .Add(P_ET_FIXING_BOLTS_ROLE_NAME, "Bolt", ePersistency.Persistent, 1, , True, False)

            .Add(P_EB_FIXING_BOLTS_TYPE, "SET", ePersistency.Persistent, 1, , True, False)
            .Add(P_EB_FIXING_BOLTS_MATERIAL, "4.6", ePersistency.Persistent, 1, , True, False)
            .Add(P_EB_FIXING_BOLTS_COATING, "BZP", ePersistency.Persistent, 1, , True, False)
            .Add(P_EB_FIXING_BOLTS_ASSEMBLY, "Standard", ePersistency.Persistent, 1, , True, False)
            .Add(P_EB_FIXING_BOLTS_ROLE_NAME, "Bolt", ePersistency.Persistent, 1, , True, False)

            ' Strut weld settings registered on the joint. CreateMyObjects builds its weld role
            ' with fixed attribute values instead of reading these.
            .Add("UpperWeldTypeStrut", 9, ePersistency.Persistent, 1, , True, False)
            .Add("UpperWeldSurfaceShapeStrut", 0, ePersistency.Persistent, 1, , True, False)
            .Add("UpperWeldPreparationStrut", 0, ePersistency.Persistent, 1, , True, False)
            .Add("UpperWeldSizeStrut", 6.0, ePersistency.Persistent, 1, , True, False)
            .Add("LowerWeldTypeStrut", 9, ePersistency.Persistent, 1, , True, False)
            .Add("LowerWeldSurfaceShapeStrut", 0, ePersistency.Persistent, 1, , True, False)
            .Add("LowerWeldPreparationStrut", 0, ePersistency.Persistent, 1, , True, False)
            .Add("LowerWeldSizeStrut", 6.0, ePersistency.Persistent, 1, , True, False)
            .Add("LowerWeldDistanceFromUpperStrut", 10.0, ePersistency.Persistent, 1, , True, False)
            .Add("WeldLocationStrut", "Shop", ePersistency.Persistent, 1, , True, False)
            .Add("WeldSingleLengthStrut", 0.0, ePersistency.Persistent, 1, , True, False)
            .Add("WeldContinuousStrut", 0, ePersistency.Persistent, 1, , True, False)
            .Add("WeldTextStrut", "", ePersistency.Persistent, 1, , True, False)

            .Add(P_FIRST_RAFTER, "", ePersistency.Persistent Or ePersistency.Design, 1, , False, True, eTemplateMatching.eTemplateWebFlangeMatching)
            .Add(P_SECOND_RAFTER, "", ePersistency.Persistent Or ePersistency.Design, 1, , False, True, eTemplateMatching.eTemplateWebFlangeMatching)
            .Add(P_PURLIN, "", ePersistency.Persistent Or ePersistency.Design, 1, , False, True, eTemplateMatching.eTemplateOrientationMatching)
            .Add(P_TYPE, "", ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add("NumberOfRows", 1, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            ' Read first as the number of purlins to take from InputObjects, then overwritten with
            ' Purlins.Count. Every later loop bound uses it.
            .Add(P_NUMBER_OF_PURLINS, 1, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            ' 0/1 flags, set to 1 when an eaves beam or ridge beam block is present. Later steps
            ' compare them with = 1.
            .Add(P_IS_EAVES_BEAM, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_IS_RIDGE_EAVES_BEAM, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_IS_CANTILEVER, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_ROOF_BAY_SPAN, 0.0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_NUMBER_OF_RAFTERS, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_NUMBER_OF_EAVESBEAMS, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
            .Add(P_NUMBER_OF_RIDGEBEAMS, 0, ePersistency.Persistent Or ePersistency.Design, 1, , False, False)
        End With
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' CreateMyObjects assigns Rafter1 and Rafter2 twice, before and after SetupCS, because SetupCS
    ''' can replace the Rafters array with the two rafters swapped. With a single rafter both refer
    ''' to that rafter.
    ''' </summary>
    Friend Property Rafter2() As StraightBeam
        Get
            Return m_Rafter2
        End Get
        Set(ByVal value As StraightBeam)
            m_Rafter2 = value
        End Set
    End Property

    Friend Property Rafter1() As StraightBeam
        Get
            Return m_Rafter1
        End Get
        Set(ByVal value As StraightBeam)
            m_Rafter1 = value
        End Set
    End Property

    Friend Property LevelCount() As Integer
        Get
            LevelCount = m_LevelCount
        End Get
        Set(ByVal value As Integer)
            m_LevelCount = value
        End Set
    End Property
    Friend Property RowCount() As Integer
        Get
            RowCount = m_RowCount
        End Get
        Set(ByVal value As Integer)
            m_RowCount = value
        End Set
    End Property
    Friend Property JointDialogCaption() As Long
        Get
            Return m_JointDialogCaption
        End Get
        Set(ByVal Value As Long)
            m_JointDialogCaption = Value
        End Set
    End Property

#End Region

#Region "Methods"

#Region "Create Geometry"
    ''' <summary>
    ''' Builds the whole restraint system in a fixed order: roles, input split, table lookups,
    ''' coordinate system, setting-outs, standard details, section data, helper setup, first-pass
    ''' braces, eaves ties, straddle pairing, a second pass over levels, and the write-back of brace
    ''' levels. Later steps depend on state left by earlier ones, such as CleatSides, m_SettingOut,
    ''' IntI and the helper properties, so the steps cannot be reordered freely.
    ''' </summary>
    Public Overrides Sub CreateMyObjects()
        Try
            'Add Access Role
            Dim CRBoltsDiagTieRole As Role
            ' Each bolt role name is the configured role name plus a different '#' suffix. The
            ' four bolt groups therefore get separate roles even though all their configured names
            ' default to Bolt.
            CRBoltsDiagTieRole = ConstructionHelpers.ConstructRole(Me("DiagonalBraceFixingBoltsModelRoleName").Value & "#8", eClassType.eBoltType, False)
            Common.EnableBoltAttributes(CRBoltsDiagTieRole)

            Dim CRBoltsStrutRole As Role
            CRBoltsStrutRole = ConstructionHelpers.ConstructRole(Me("StrutBoltsModelRoleName").Value & "#9", eClassType.eBoltType, False)
            Common.EnableBoltAttributes(CRBoltsStrutRole)

            Dim CRBoltsET_Role As Role
            CRBoltsET_Role = ConstructionHelpers.ConstructRole(Me(P_ET_FIXING_BOLTS_ROLE_NAME).Value & "#10", eClassType.eBoltType, False)
            Common.EnableBoltAttributes(CRBoltsET_Role)

            Dim CRBoltsEB_Role As Role
            CRBoltsEB_Role = ConstructionHelpers.ConstructRole(Me(P_EB_FIXING_BOLTS_ROLE_NAME).Value & "#11", eClassType.eBoltType, False)
            Common.EnableBoltAttributes(CRBoltsEB_Role)

            ' The weld role takes fixed attribute values of 1 rather than the strut weld
            ' properties.
            Dim WeldRole As Role
            WeldRole = ConstructionHelpers.ConstructRole("Weld#12", eClassType.eWeldType, False)
            WeldRole.Attribute(eAttributeCodes.WeldPreparation) = 1
            WeldRole.Attribute(eAttributeCodes.WeldContinuity) = 1
            WeldRole.Attribute(eAttributeCodes.WeldType) = 1

            ' i is a running cursor into InputObjects shared by the four loops below, so the
            ' blocks must be read in this order. Example: 2 rafters, 1 eaves beam, 5 purlins and 0
            ' ridge beams take indices 0-1, 2 and 3-7. The ridge loop then runs from 8 to 7, which
            ' means it does not run.
            Dim Rafters As AstObjectsArr
            Dim EavesBeam As StraightBeam
            Dim RidgeBeam As StraightBeam
            Rafters = ThisJoint.CreateObjectsArray
            Dim Purlins As AstObjectsArr = ThisJoint.CreateObjectsArray
            Dim index As Integer
            Dim i As Integer = 0
            'Collect the input members. 
            With Rafters
                'Rafter
                For index = i To CInt(i + Me(P_NUMBER_OF_RAFTERS).Value - 1)
                    .Add(ThisJoint.InputObjects.Item(index))
                    i = i + 1
                Next

                'EavesBeam
                For index = i To CInt(i + Me(P_NUMBER_OF_EAVESBEAMS).Value - 1)
                    ' With a count above one, each pass overwrites EavesBeam, so the last eaves
                    ' beam read is the one used. The flag is set to 1 as soon as one eaves beam is
                    ' read.
                    EavesBeam = ThisJoint.InputObjects.Item(index)
                    Me(P_IS_EAVES_BEAM).Value = 1
                    i = i + 1
                Next

            End With

            'Purlins
            For index = i To CInt(i + Me(P_NUMBER_OF_PURLINS).Value - 1)
                Purlins.Add(ThisJoint.InputObjects.Item(index))
                i = i + 1
            Next

            'Ridge beam
            For index = i To CInt(i + Me(P_NUMBER_OF_RIDGEBEAMS).Value - 1)
                RidgeBeam = ThisJoint.InputObjects.Item(index)
                Me(P_IS_RIDGE_EAVES_BEAM).Value = 1
                i = i + 1
            Next


            ' With a single rafter Rafter2 is the same beam; SetupCS likewise falls back to the
            ' first rafter as the far one.
            Rafter1 = Rafters.Item(0)
            If Rafters.Count > 1 Then
                Rafter2 = Rafters.Item(1)
            Else
                Rafter2 = Rafters.Item(0)
            End If

            Dim FirstPurlin As StraightBeam
            FirstPurlin = Purlins.Item(0)

            ' Taken from the array so that later loop bounds and the top-purlin index match the
            ' purlins actually collected.
            Me(P_NUMBER_OF_PURLINS).Value = Purlins.Count
            Me(P_FIRST_RAFTER).Value = Rafter1.getProfType.getKey
            Me(P_SECOND_RAFTER).Value = Rafter2.getProfType.getKey
            Me(P_PURLIN).Value = FirstPurlin.getProfType.getKey
            ' Stores the literal text Type, which is the value of P_TYPE itself.
            Me(P_TYPE).Value = P_TYPE

            ' ReDim without Preserve clears every grip-length entry left by a previous run. The
            ' array gets NumberOfPurlins + 1 rows and 4 columns, and only the Rev brace codes
            ' below write to it, at row NumberOfPurlins - 1.
            ReDim m_BoltsAdditionalGripLenghts(CInt(Me(P_NUMBER_OF_PURLINS).Value), 3)

            Dim MembersTable As OdbcTable
            MembersTable = New OdbcTable
            MembersTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories")

            ' PurlinsValidation receives the table ByRef, with 11 as the existence column. The
            ' GetAt calls below do no search of their own: they read the table's current row right
            ' after this call.
            PurlinsValidation(Purlins, MembersTable, 11)

            ' Purlin-row columns used below: 13 is the section name (the key for the span,
            ' standards and dimension tables), 5 the thickness, 7 and 8 the two gauge lines, 14
            ' the pitch and 15 the type name (both used as suffixes of the strut table keys).
            Dim PurlinSectionName As Object = MembersTable.GetAt(13)
            Dim PurlinWidth As Double = MembersTable.GetAt(4)
            Dim PurlinThickness As Double = MembersTable.GetAt(5)
            Dim PurlinNumHolesOnWeb As Integer = MembersTable.GetAt(6)
            Dim PurlinGaugeLine1 As Double = MembersTable.GetAt(7)
            Dim PurlinGaugeLine2 As Double = MembersTable.GetAt(8)
            Dim PurlinPitchAlong As Object = MembersTable.GetAt(14)
            Dim PurlinTypeName As Object = MembersTable.GetAt(15)

            ' The four-argument SetupCS needs a second member to find the direction across the
            ' purlins: the second purlin, or the eaves beam when there is only one purlin. One
            ' purlin with no eaves beam cancels the rule, even when a ridge beam is present.
            Dim CS As CS3d = New CS3d
            If Purlins.Count > 1 Then
                CS = SetupCS(FirstPurlin, Purlins.Item(1), Me(P_IS_CANTILEVER).Value, Rafters)
            ElseIf Me(P_IS_EAVES_BEAM).Value = 1 Then
                CS = SetupCS(FirstPurlin, EavesBeam, Me(P_IS_CANTILEVER).Value, Rafters)
            Else
                Throw New CancelRuleException("CS calculation is not possible.")
            End If

            ' Read again because SetupCS takes Rafters ByRef. When the second rafter lies at
            ' negative local x, SetupCS replaces the array with the rafters swapped.
            Rafter1 = Rafters.Item(0)
            If Rafters.Count > 1 Then
                Rafter2 = Rafters.Item(1)
            Else
                Rafter2 = Rafters.Item(0)
            End If

            ' CantileverValidations sets SettingOut1/2 to the stub offset d and 999999,
            ' RoofBaySpan to their sum, RoofSystemType to None and RoofCondition to Cantilever. In
            ' the Left case the CS is shifted by -(999999 + d). The single row, at cumulative
            ' distance 999999 from the shifted origin, then lies d before the original origin
            ' along the shift.
            If Me(P_IS_CANTILEVER).Value = 1 Then
                CantileverValidations(Rafter1, Purlins, False)
                If Me(P_CANTILEVER_RESTRAINT_POSITION).Value = LEFT Then
                    CS.TranslateCS(ConstructionHelpers.ConstructVector3d(Me(P_ROOF_BAY_SPAN).Value * -1, 0, 0))
                End If
            End If
            ' The roof pitch is the angle in degrees between global Z and the CS Z axis, folded
            ' into 0..90. Example: a CS Z axis 174 degrees from global Z gives a pitch of 6
            ' degrees.
            Select Case Me(P_ROOF_SYSTEM_TYPE).Value
                Case "Standard"
                    Dim CentralBay As Boolean = True
                    Dim RoofPitch As Double
                    RoofPitch = ConstructionHelpers.ZAxis.GetAngle(CS.ZAxis)
                    RoofPitch = RoofPitch * 180 / Math.PI
                    If RoofPitch > 90 Then
                        RoofPitch = 180 - RoofPitch
                    End If

                    Dim SpantableMid As OdbcTable
                    SpantableMid = New OdbcTable
                    SpantableMid.SetCurrent("AstorRules.UK_SPT_CR_Accessories_SpanStd")
                    ' The first row is matched on the section name in column 1 and 0 in column 2.
                    ' The loop below then steps forward by key through the following rows.
                    SpantableMid.AddSearchCriteria(1, PurlinSectionName)
                    SpantableMid.AddSearchCriteria(2, 0)
                    SpantableMid.Search()
                    Dim ConversionNeeded As Boolean = False
                    ' Each range check uses a strict lower bound, so a flat roof is nudged to 0.1
                    ' degrees to fall inside a row whose slope minimum is 0. The pitch is set back
                    ' to 0 after the search.
                    If RoofPitch = 0 Then
                        RoofPitch = 0.1
                        ConversionNeeded = True
                    End If
                    ' Walks consecutive rows by key until the section name changes (no match, so
                    ' the midspan fallback applies) or a row has SlopeMin < pitch <= SlopeMax and
                    ' BaySpanMin < span <= BaySpanMax. Column 6 of the matching row gives the
                    ' split: 0 keeps the fallback, 1 halves the span, 2 splits it in thirds, and
                    ' any other value leaves CentralBay True. Example: span 6000 with code 2 gives
                    ' setting-outs 2000, 2000, 2000, 0.
                    Do
                        Dim SlopeMin As Single = CType(SpantableMid.GetAt(2), Single)
                        Dim SlopeMax As Single = CType(SpantableMid.GetAt(3), Single)
                        Dim BaySpanMin As Single = CType(SpantableMid.GetAt(4), Single)
                        Dim BaySpanMax As Single = CType(SpantableMid.GetAt(5), Single)

                        If PurlinSectionName <> SpantableMid.GetAt(1) Then
                            CentralBay = True
                            Exit Do
                        End If
                        If SlopeMin < RoofPitch AndAlso RoofPitch <= SlopeMax Then
                            If BaySpanMin < Me(P_ROOF_BAY_SPAN).Value AndAlso Me(P_ROOF_BAY_SPAN).Value <= BaySpanMax Then
                                Select Case SpantableMid.GetAt(6)
                                    Case 0
                                        CentralBay = True
                                    Case 1
                                        Me(P_SETTING_OUT_1).Value = Me(P_ROOF_BAY_SPAN).Value / 2.0
                                        Me(P_SETTING_OUT_2).Value = Me(P_ROOF_BAY_SPAN).Value / 2.0
                                        Me(P_SETTING_OUT_3).Value = 0.0
                                        Me(P_SETTING_OUT_4).Value = 0.0

                                        CentralBay = False
                                    Case 2
                                        Me(P_SETTING_OUT_1).Value = Me(P_ROOF_BAY_SPAN).Value / 3.0
                                        Me(P_SETTING_OUT_2).Value = Me(P_ROOF_BAY_SPAN).Value / 3.0
                                        Me(P_SETTING_OUT_3).Value = Me(P_ROOF_BAY_SPAN).Value / 3.0
                                        Me(P_SETTING_OUT_4).Value = 0.0

                                        CentralBay = False
                                    Case 3

                                End Select
                                Exit Do
                            End If
                        End If
                        Dim NewKey As Integer
                        NewKey = SpantableMid.GetCurrentKey + 1
                        SpantableMid.SetCurrentKey(NewKey)
                    Loop
                    If ConversionNeeded = True Then
                        RoofPitch = 0
                    End If
                    ' The fallback writes MidSpan into RoofSystemType, so the next run goes
                    ' straight to the MidSpan branch without the table search. A message box
                    ' informs the user.
                    If CentralBay Then
                        Me(P_ROOF_SYSTEM_TYPE).Value = "MidSpan"
                        Me(P_SETTING_OUT_1).Value = Me(P_ROOF_BAY_SPAN).Value / 2
                        Me(P_SETTING_OUT_2).Value = Me(P_ROOF_BAY_SPAN).Value / 2
                        Me(P_SETTING_OUT_3).Value = 0
                        Me(P_SETTING_OUT_4).Value = 0
                        MsgBox(DatabaseUtilities.GetGUIString(83569), MsgBoxStyle.Information, DatabaseUtilities.GetUPSString(JointDialogCaption))
                    End If

                Case "MidSpan"
                    Me(P_SETTING_OUT_1).Value = Me(P_ROOF_BAY_SPAN).Value / 2
                    Me(P_SETTING_OUT_2).Value = Me(P_ROOF_BAY_SPAN).Value / 2
                    Me(P_SETTING_OUT_3).Value = 0
                    Me(P_SETTING_OUT_4).Value = 0

                Case "ThirdSpan"
                    Me(P_SETTING_OUT_1).Value = Me(P_ROOF_BAY_SPAN).Value / 3
                    Me(P_SETTING_OUT_2).Value = Me(P_ROOF_BAY_SPAN).Value / 3
                    Me(P_SETTING_OUT_3).Value = Me(P_ROOF_BAY_SPAN).Value / 3
                    Me(P_SETTING_OUT_4).Value = 0
                Case "QuarterSpan"
                    Me(P_SETTING_OUT_1).Value = Me(P_ROOF_BAY_SPAN).Value / 4
                    Me(P_SETTING_OUT_2).Value = Me(P_ROOF_BAY_SPAN).Value / 4
                    Me(P_SETTING_OUT_3).Value = Me(P_ROOF_BAY_SPAN).Value / 4
                    Me(P_SETTING_OUT_4).Value = Me(P_ROOF_BAY_SPAN).Value / 4
                ' Only the user's first two distances are kept, and the third fills the rest of
                ' the span. Example: span 6000, SettingOut1 1000 and SettingOut2 2000 give
                ' SettingOut3 3000 and rows at 1000 and 3000. If the first two reach or exceed the
                ' span, SettingOut3 is zero or negative and the compaction below drops it.
                Case "UserDefined"
                    Me(P_SETTING_OUT_3).Value = Me(P_ROOF_BAY_SPAN).Value - Me(P_SETTING_OUT_1).Value - Me(P_SETTING_OUT_2).Value
            End Select
            ' Applied after every branch, so at most three setting-out values reach the
            ' compaction.
            Me(P_SETTING_OUT_4).Value = 0.0

            Dim SettingOutArr(3) As Double
            SettingOutArr(0) = Me(P_SETTING_OUT_1).Value
            SettingOutArr(1) = Me(P_SETTING_OUT_2).Value
            SettingOutArr(2) = Me(P_SETTING_OUT_3).Value
            SettingOutArr(3) = Me(P_SETTING_OUT_4).Value

            ' Moves the positive values to the front of m_SettingOut; IntI ends as their count
            ' minus one, which is the number of restraint rows. Example: 2000, 2000, 2000, 0 gives
            ' IntI = 2 and rows at 2000 and 4000. A single positive value gives IntI = 0 and no
            ' rows.
            Dim IntI As Integer = -1
            Dim IntJ As Integer = 0
            Dim IntP As Integer = 0
            Do While IntP <= 3
                If SettingOutArr(IntP) > 0 Then
                    m_SettingOut(IntJ) = SettingOutArr(IntP)
                    IntJ = IntJ + 1
                    IntI = IntI + 1
                End If
                IntP = IntP + 1
            Loop

            Dim MemberTable As OdbcTable
            MemberTable = New OdbcTable
            MemberTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Stds")

            Dim StdDetails As String
            ' Maps RoofCondition to the standard-details key. A value outside these cases leaves
            ' StdDetails unset for the search.
            Select Case Me(P_ROOF_CONDITION).Value
                Case "Standard"
                    If Me(P_VALLEY_CONDITION).Value = 1 Then
                        StdDetails = "Roof_Std_Valley"
                    Else
                        StdDetails = "Roof_Std_No_Valley"
                    End If

                Case "MonoPitch"
                    If Me(P_VALLEY_CONDITION).Value = 1 Then
                        StdDetails = "Roof_Mono_Pitch_Valley"
                    Else
                        StdDetails = "Roof_Mono_Pitch_No_Valley"
                    End If

                Case "ShallowPitch"
                    StdDetails = "Roof_Shallow_Pitch"

                Case "Tiled"
                    StdDetails = "Roof_Tiled_Pitch"

                Case "Cantilever"
                    StdDetails = "Roof_Cantilever"
                    If Me(P_CANTILEVER_RESTRAINT_TYPE).Value = "RSType" Then
                        Me("CladdingType").Value = "NonRestrained"
                    Else
                        Me("CladdingType").Value = "Restrained"
                    End If
            End Select

            ' Looks for one row per section, standard detail and cladding type. Its columns give
            ' the maximum restraint strut spacing (7), StrutType (9), the DB strut type (10), the
            ' brace location factor (11), the key prefixes for the brace and strut rows (5 and 6)
            ' and the standard brace-level code (8).
            MemberTable.AddSearchCriteria(1, PurlinSectionName)
            MemberTable.AddSearchCriteria(2, StdDetails)
            MemberTable.AddSearchCriteria(3, Me("CladdingType").Value)
            MemberTable.Search()

            Dim ColdRolledDiagMaxRStrutSpace As Single = MemberTable.GetAt(7)
            Me("StrutType").Value = MemberTable.GetAt(9)
            Me(P_DBSTRUT_TYPE).Value = MemberTable.GetAt(10)
            Dim DBLocationFactor As Single = MemberTable.GetAt(11)
            Dim DBSectionKey As String
            ' A strut-table key is a prefix, an underscore and a purlin suffix. The suffix is the
            ' purlin type name for RS and the purlin pitch value otherwise, so prefix P with pitch
            ' 70 gives the key P_70.
            If Me("StrutType").Value = "RS" Then
                DBSectionKey = MemberTable.GetAt(5) & "_" & PurlinTypeName
            Else
                DBSectionKey = MemberTable.GetAt(5) & "_" & PurlinPitchAlong
            End If
            Dim DBStrutSectionKey As String
            If Me(P_DBSTRUT_TYPE).Value = "RS" Then
                DBStrutSectionKey = MemberTable.GetAt(6) & "_" & PurlinTypeName
            Else
                DBStrutSectionKey = MemberTable.GetAt(6) & "_" & PurlinPitchAlong
            End If

            ' IsTopBraceInversed is reset on each run and set only by the Rev codes. The codes
            ' become 1-based levels: with 6 purlins, DB_Top gives 5 (the gap between the two top
            ' purlins) and DB_1_Top gives 1,5. The Rev forms also add 6 to both grip-length
            ' columns of row NumberOfPurlins - 1.
            IsTopBraceInversed = False
            Select Case CStr(MemberTable.GetAt(8))
                Case "DB_1"
                    Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value = "1"

                Case "DB_Top"
                    Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value = Me(P_NUMBER_OF_PURLINS).Value - 1

                Case "DB_1_Top"
                    Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value = "1," & Me(P_NUMBER_OF_PURLINS).Value - 1

                Case "DB_1_Top_Rev"
                    Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value = "1," & Me(P_NUMBER_OF_PURLINS).Value - 1
                    IsTopBraceInversed = True
                    MyBase.BoltsAdditionalGripLenghts(Me(P_NUMBER_OF_PURLINS).Value - 1, 0) = 6
                    MyBase.BoltsAdditionalGripLenghts(Me(P_NUMBER_OF_PURLINS).Value - 1, 1) = 6
                Case "DB_Top_Rev"
                    Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value = Me(P_NUMBER_OF_PURLINS).Value - 1
                    IsTopBraceInversed = True
                    MyBase.BoltsAdditionalGripLenghts(Me(P_NUMBER_OF_PURLINS).Value - 1, 0) = 6
                    MyBase.BoltsAdditionalGripLenghts(Me(P_NUMBER_OF_PURLINS).Value - 1, 1) = 6
                Case Else
                    Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value = ""
            End Select

            'Diag brace table
            Dim MembersTable2 As OdbcTable
            MembersTable2 = New OdbcTable
            MembersTable2.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Struts")

            MembersTable2.SetCurrentKey(DBSectionKey)

            Dim ColdRolledDiagonalBraceSectionName As String
            Dim ColdRolledDiagonalBraceTypeNameText As String
            Dim ColdRolledDiagonalBraceCSRotation As Single
            Dim ColdRolledDiagonalBraceEndGap As Single
            Dim ColdRolledDiagonalBraceOffsetZ As Single
            Dim ColdRolledDiagonalBraceRailHoleType As String
            Dim ColdRolledDiagonalBraceNumHoleOnRail_X As Single
            Dim ColdRolledDiagonalBraceNumHoleOnRail_Y As Single
            Dim ColdRolledDiagonalBracePitchAlong As Single
            Dim ColdRolledDiagonalBraceCleatLength As Single
            Dim ColdRolledDiagonalBraceRotationRefer As Single
            Dim ColdRolledDiagonalBraceCleatSectionKey As Integer
            Dim ColdRolledDiagonalBraceCleatCSRotation As Single
            Dim ColdRolledDiagonalBracePointRefFactor As Single
            Dim ColdRolledDiagonalBraceCleatOffset As Single
            Dim ColdRolledDiagonalBraceOffsetZTop As Single
            Dim ColdRolledDiagonalBraceNumBolts_X As Single
            Dim ColdRolledDiagonalBraceNumBolts_Y As Single
            Dim ColdRolledDiagonalBraceStaggerFactor As Single
            Dim ColdRolledDiagonalBraceBoltsDiameter As Single
            Dim ColdRolledDiagonalBraceBoltsType As String

            With MembersTable2
                ColdRolledDiagonalBraceSectionName = .GetAt(1)
                ColdRolledDiagonalBraceTypeNameText = .GetAt(2)
                ColdRolledDiagonalBraceCSRotation = .GetAt(3)
                ColdRolledDiagonalBraceEndGap = .GetAt(4)
                ColdRolledDiagonalBraceOffsetZ = .GetAt(5)
                ColdRolledDiagonalBraceRailHoleType = .GetAt(6)
                ColdRolledDiagonalBraceNumHoleOnRail_X = .GetAt(7)
                ColdRolledDiagonalBraceNumHoleOnRail_Y = .GetAt(8)
                ColdRolledDiagonalBracePitchAlong = .GetAt(9)
                ColdRolledDiagonalBraceCleatLength = .GetAt(10)
                ColdRolledDiagonalBraceRotationRefer = .GetAt(11)
                ColdRolledDiagonalBraceCleatSectionKey = .GetAt(12)
                ColdRolledDiagonalBraceCleatCSRotation = .GetAt(13)
                ColdRolledDiagonalBracePointRefFactor = .GetAt(14)
                ColdRolledDiagonalBraceCleatOffset = .GetAt(15)
                ColdRolledDiagonalBraceOffsetZTop = .GetAt(16)
                ColdRolledDiagonalBraceNumBolts_X = .GetAt(17)
                ColdRolledDiagonalBraceNumBolts_Y = .GetAt(18)
                ColdRolledDiagonalBraceStaggerFactor = .GetAt(19)
                ColdRolledDiagonalBraceBoltsDiameter = .GetAt(20)
                ColdRolledDiagonalBraceBoltsType = .GetAt(21)
            End With

            'strut table
            Dim MembersTable3 As OdbcTable
            MembersTable3 = New OdbcTable
            MembersTable3.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Struts")

            MembersTable3.SetCurrentKey(DBStrutSectionKey)

            Dim ColdRolledStrutSectionName As String
            Dim ColdRolledStrutTypeNameText As String
            Dim ColdRolledStrutCSRotation As Single
            Dim ColdRolledStrutEndGap As Single
            Dim ColdRolledStrutOffsetZ As Single
            Dim ColdRolledStrutRailHoleType As String
            Dim ColdRolledStrutNumHoleOnRail_X As Single
            Dim ColdRolledStrutNumHoleOnRail_Y As Single
            Dim ColdRolledStrutPitchAlong As Single
            Dim ColdRolledStrutCleatLength As Single
            Dim ColdRolledStrutRotationRefer As Single
            Dim ColdRolledStrutCleatSectionKey As Integer
            Dim ColdRolledStrutCleatCSRotation As Single
            Dim ColdRolledStrutPointRefFactor As Single
            Dim ColdRolledStrutCleatOffset As Single
            Dim ColdRolledStrutOffsetZTop As Single
            Dim ColdRolledStrutNumBolts_X As Single
            Dim ColdRolledStrutNumBolts_Y As Single
            Dim ColdRolledStrutStaggerFactor As Single
            Dim ColdRolledStrutBoltsDiameter As Single
            Dim ColdRolledStrutBoltsType As String

            With MembersTable3
                ColdRolledStrutSectionName = .GetAt(1)
                ColdRolledStrutTypeNameText = .GetAt(2)
                ColdRolledStrutCSRotation = .GetAt(3)
                ColdRolledStrutEndGap = .GetAt(4)
                ColdRolledStrutOffsetZ = .GetAt(5)
                ColdRolledStrutRailHoleType = .GetAt(6)
                ColdRolledStrutNumHoleOnRail_X = .GetAt(7)
                ColdRolledStrutNumHoleOnRail_Y = .GetAt(8)
                ColdRolledStrutPitchAlong = .GetAt(9)
                ColdRolledStrutCleatLength = .GetAt(10)
                ColdRolledStrutRotationRefer = .GetAt(11)
                ColdRolledStrutCleatSectionKey = .GetAt(12)
                ColdRolledStrutCleatCSRotation = .GetAt(13)
                ColdRolledStrutPointRefFactor = .GetAt(14)
                ColdRolledStrutCleatOffset = .GetAt(15)
                ColdRolledStrutOffsetZTop = .GetAt(16)
                ColdRolledStrutNumBolts_X = .GetAt(17)
                ColdRolledStrutNumBolts_Y = .GetAt(18)
                ColdRolledStrutStaggerFactor = .GetAt(19)
                ColdRolledStrutBoltsDiameter = .GetAt(20)
                ColdRolledStrutBoltsType = .GetAt(21)
            End With

            ' One row per level. Columns 0-2 hold the Boolean result of each row's brace creation,
            ' column 3 marks a level that gets braces, and column 4 marks a level that came from
            ' the standard list. The extra top row lets CleatSides(level + 1, 3) be read at the
            ' last level. Row results never go past column 1 because IntI is at most 2.
            Dim CleatSides(CInt(Me(P_NUMBER_OF_PURLINS).Value - 1), 4) As Boolean

            Dim LevelsStr As String()
            Dim LevelStr As String

            LevelsStr = Nothing

            ' User levels. Tokens that are not numeric are skipped, and level numbers are 1-based,
            ' so 1 marks index 0. With one purlin the range 0 to -1 is empty and nothing is
            ' marked.
            LevelsStr = CStr(Me(P_DIAGONAL_BRACE_PURLIN_LEVELS).Value).Split(",")

            For m_LevelCount = 0 To Me(P_NUMBER_OF_PURLINS).Value - 2
                CleatSides(m_LevelCount, 3) = False
                For Each LevelStr In LevelsStr
                    If IsNumeric(LevelStr) AndAlso CInt(LevelStr) = (m_LevelCount + 1) Then
                        CleatSides(m_LevelCount, 3) = True
                        Exit For
                    End If
                Next
            Next

            LevelsStr = Nothing
            ' Standard levels set both column 3 and column 4, and column 4 lets the final
            ' write-back drop them again, so only user-chosen levels are stored back. Example:
            ' user 1,3 and standard 5 with 6 purlins give braces at indices 0, 2 and 4 and a
            ' stored list of 1,3. LevelsStr keeps this standard list for the DDB test below.
            LevelsStr = CStr(Me(P_DIAGONAL_BRACE_PURLIN_LEVELS_STD).Value).Split(",")

            For m_LevelCount = 0 To Me(P_NUMBER_OF_PURLINS).Value - 2
                For Each LevelStr In LevelsStr
                    If IsNumeric(LevelStr) AndAlso CInt(LevelStr) = (m_LevelCount + 1) Then
                        CleatSides(m_LevelCount, 3) = True
                        CleatSides(m_LevelCount, 4) = True
                        Exit For
                    End If
                Next
            Next

            ' The eaves tie goes on the side opposite the restraint stagger, and this overwrites
            ' any stored EavesTiePosition.
            If Me(P_RESTRAINT_STAGGER_POSITION).Value = LEFT Then
                ColdRolledStrutTypeB.SagBarsStaggerPosition = -1
                Me(P_EAVES_TIE_POSITION).Value = RIGHT
            Else
                ColdRolledStrutTypeB.SagBarsStaggerPosition = 1
                Me(P_EAVES_TIE_POSITION).Value = LEFT
            End If

            '*******diagonal brace dimensions*******
            Dim MembersTable4 As OdbcTable
            MembersTable4 = New OdbcTable
            MembersTable4.SetCurrent("AstorRules.UK_SPT_CR_Accessories_DiagBrace")
            MembersTable4.SetCurrentKey("DB_Roof_" & PurlinSectionName)

            ' Brace dimensions come from the row keyed DB_Roof_ plus the purlin section name.
            ' Column 1 is a standard name resolved through GetSectionName and GetTypeNameText.
            ' Columns 3, 4, 5 and 10 give the Z offset, the start and end shortening and the bolt
            ' diameter.
            ColdRolledDiagonalBraceTypeA.Initialise(CType(Me, ASRuleBase))
            ColdRolledDiagonalBraceTypeA.NumberOfRows = IntI
            ColdRolledDiagonalBraceTypeA.MemberGaugeLine1 = PurlinGaugeLine1
            ColdRolledDiagonalBraceTypeA.MemberGaugeLine2 = PurlinGaugeLine2
            ColdRolledDiagonalBraceTypeA.StrutHolesPitchAlong = ColdRolledStrutPitchAlong
            ColdRolledDiagonalBraceTypeA.SectionName = GetSectionName(CStr(MembersTable4.GetAt(1)))
            ColdRolledDiagonalBraceTypeA.TypeNameText = GetTypeNameText(CStr(MembersTable4.GetAt(1)))
            ColdRolledDiagonalBraceTypeA.BoltsDiameter = CType(MembersTable4.GetAt(10), Single)
            ColdRolledDiagonalBraceTypeA.Offset_Z = CType(MembersTable4.GetAt(3), Single)
            ColdRolledDiagonalBraceTypeA.ShortenStart = CType(MembersTable4.GetAt(4), Single)
            ColdRolledDiagonalBraceTypeA.ShortenEnd = CType(MembersTable4.GetAt(5), Single)
            ColdRolledDiagonalBraceTypeA.DBLocationFactor = DBLocationFactor
            ColdRolledDiagonalBraceTypeA.BoltsRole = CRBoltsDiagTieRole
            ColdRolledDiagonalBraceTypeA.StrutBoltsDiameter = ColdRolledDiagonalBraceBoltsDiameter
            ColdRolledDiagonalBraceTypeA.FourHolesMayReqd = m_4HolesMayReqd

            '******** Struts dimensions********
            ColdRolledStrutTypeA.Initialise(CType(Me, ASRuleBase))
            ColdRolledStrutTypeA.MemberThickness = PurlinThickness
            ColdRolledStrutTypeA.MemberGuageLine1 = PurlinGaugeLine1
            ColdRolledStrutTypeA.MemberGuageLine2 = PurlinGaugeLine2
            ColdRolledStrutTypeA.NumberOfMembers = CInt(Me(P_NUMBER_OF_PURLINS).Value)

            ColdRolledStrutTypeB.Initialise(CType(Me, ASRuleBase))
            ColdRolledStrutTypeB.MemberThickness = PurlinThickness
            ColdRolledStrutTypeB.MemberGuageLine1 = PurlinGaugeLine1
            ColdRolledStrutTypeB.MemberGuageLine2 = PurlinGaugeLine2
            ColdRolledStrutTypeB.NumberOfMembers = CInt(Me(P_NUMBER_OF_PURLINS).Value)

            ' These offsets are reset on every run, so they stay zero unless the DDB branch below
            ' applies.
            ColdRolledDiagonalBraceTypeA.MidSettingOutOffset = 0
            ColdRolledStrutTypeA.StrutOffsetAlongX = 0
            ColdRolledEavesTieTypeA.StrutOffsetAlongX = 0
            ColdRolledDiagonalBraceTypeA.IsFBCleat = False
            ColdRolledEavesTieTypeA.IsFBCleat = False
            m_4HolesMayReqd = False
            Dim DDBOffset As Double = 100
            DDBOffset = Me("DDBFixingOffset").Value
            ' Applies only with NonRestrained cladding, RS struts, a non-empty standard
            ' brace-level list and exactly one row. The strut hole pitch becomes DDBFixingOffset,
            ' and half of it offsets the brace and strut one way and the eaves tie the other. With
            ' 100 and Left stagger they get -50, -50 and +50.
            If Me("CladdingType").Value = "NonRestrained" AndAlso Me("StrutType").Value = "RS" AndAlso LevelsStr.Length > 0 AndAlso LevelsStr(0) <> "" AndAlso IntI = 1 Then
                ColdRolledStrutPitchAlong = CType(DDBOffset, Single)
                ColdRolledStrutTypeA.StrutHolesPitchAlong = ColdRolledStrutPitchAlong
                ColdRolledDiagonalBraceTypeA.StrutHolesPitchAlong = ColdRolledStrutPitchAlong
                If Me(P_RESTRAINT_STAGGER_POSITION).Value = LEFT Then
                    ColdRolledDiagonalBraceTypeA.MidSettingOutOffset = DDBOffset * -0.5
                    ColdRolledStrutTypeA.StrutOffsetAlongX = DDBOffset * -0.5
                    ColdRolledEavesTieTypeA.StrutOffsetAlongX = DDBOffset * 0.5
                Else
                    ColdRolledDiagonalBraceTypeA.MidSettingOutOffset = DDBOffset * 0.5
                    ColdRolledStrutTypeA.StrutOffsetAlongX = DDBOffset * 0.5
                    ColdRolledEavesTieTypeA.StrutOffsetAlongX = DDBOffset * -0.5
                End If
                m_4HolesMayReqd = True
                ColdRolledDiagonalBraceTypeA.FourHolesMayReqd = m_4HolesMayReqd
            End If

            ' For SB, StrutTypeA takes the strut-table row and StrutTypeB (sag bars) takes the
            ' brace-table row. For RS or VS, StrutTypeA takes the brace-table row and StrutTypeB
            ' gets no section data here. In both cases StrutPointRefFactor is the maximum
            ' restraint strut spacing from the standards table, not the row's own point reference
            ' factor.
            If Me("StrutType").Value = "SB" Then
                ColdRolledStrutTypeA.StrutSectionName = GetSectionName(ColdRolledStrutSectionName)
                ColdRolledStrutTypeA.StrutTypeNameText = GetTypeNameText(ColdRolledStrutSectionName)
                ColdRolledStrutTypeA.StrutCleatSectionName = GetSectionName(ColdRolledStrutTypeNameText)
                ColdRolledStrutTypeA.StrutCleatTypeNameText = GetTypeNameText(ColdRolledStrutTypeNameText)

                ColdRolledStrutTypeA.StrutCSRotation = ColdRolledStrutCSRotation
                ColdRolledStrutTypeA.StrutEndGap = ColdRolledStrutEndGap
                ColdRolledStrutTypeA.StrutOffset = ColdRolledStrutOffsetZ
                ColdRolledStrutTypeA.StrutRailHoleType = ColdRolledStrutRailHoleType
                ColdRolledStrutTypeA.StrutNumHoleOnRail_X = CInt(ColdRolledStrutNumHoleOnRail_X)
                ColdRolledStrutTypeA.StrutNumHoleOnRail_Y = CInt(ColdRolledStrutNumHoleOnRail_Y)
                ColdRolledStrutTypeA.StrutHolesPitchAlong = ColdRolledStrutPitchAlong
                ColdRolledStrutTypeA.StrutCleatLength = ColdRolledStrutCleatLength
                ColdRolledStrutTypeA.StrutRotationReference = CInt(ColdRolledStrutRotationRefer)
                ColdRolledStrutTypeA.StrutCleatRefAxis = ColdRolledStrutCleatSectionKey

                ColdRolledStrutTypeA.StrutCleatOffset = ColdRolledStrutCleatOffset

                ColdRolledStrutTypeA.StrutCleatRefAxis = ColdRolledStrutCleatSectionKey
                ColdRolledStrutTypeA.StrutCleatCSRotation = ColdRolledStrutCleatCSRotation
                ColdRolledStrutTypeA.StrutPointRefFactor = ColdRolledDiagMaxRStrutSpace
                ColdRolledStrutTypeA.StrutCleatOffset = ColdRolledStrutCleatOffset
                ColdRolledStrutTypeA.StrutNumBolts_X = CInt(ColdRolledStrutNumBolts_X)
                ColdRolledStrutTypeA.StrutNumBolts_Y = CInt(ColdRolledStrutNumBolts_Y)
                ColdRolledStrutTypeA.StrutBoltsDiameter = ColdRolledStrutBoltsDiameter

                '--------------------------------------------------------------------------
                'sag bars
                ColdRolledStrutTypeB.StrutSectionName = GetSectionName(ColdRolledDiagonalBraceSectionName)
                ColdRolledStrutTypeB.StrutTypeNameText = GetTypeNameText(ColdRolledDiagonalBraceSectionName)
                ColdRolledStrutTypeB.StrutSectionNameHD = GetSectionName(ColdRolledDiagonalBraceTypeNameText)
                ColdRolledStrutTypeB.StrutCSRotation = ColdRolledDiagonalBraceCSRotation
                ColdRolledStrutTypeB.StrutOffset = ColdRolledDiagonalBraceOffsetZ
                ColdRolledStrutTypeB.StrutRailHoleType = ColdRolledDiagonalBraceRailHoleType

                ColdRolledStrutTypeB.StrutNumHoleOnRail_X = CInt(ColdRolledDiagonalBraceNumHoleOnRail_X)
                ColdRolledStrutTypeB.StrutNumHoleOnRail_Y = CInt(ColdRolledDiagonalBraceNumHoleOnRail_Y)
                ColdRolledStrutTypeB.StrutHolesPitchAlong = ColdRolledDiagonalBracePitchAlong
                ColdRolledStrutTypeB.StrutPointRefFactor = ColdRolledDiagonalBracePointRefFactor
                ColdRolledStrutTypeB.StrutBoltsDiameter = ColdRolledDiagonalBraceBoltsDiameter
                ColdRolledStrutTypeB.StaggerPositionFactor = CShort(ColdRolledDiagonalBraceStaggerFactor)
                ColdRolledStrutTypeB.DiagonalBraceOffset = ColdRolledDiagonalBraceCleatLength
                ' Sets the stagger sign again, so StrutTypeB holds -1 for Left and 1 otherwise
                ' when the passes start.
                If Me(P_RESTRAINT_STAGGER_POSITION).Value = LEFT Then
                    ColdRolledStrutTypeB.SagBarsStaggerPosition = -1
                Else
                    ColdRolledStrutTypeB.SagBarsStaggerPosition = 1
                End If
            Else
                ColdRolledStrutTypeA.StrutSectionName = GetSectionName(ColdRolledDiagonalBraceSectionName)
                ColdRolledStrutTypeA.StrutTypeNameText = GetTypeNameText(ColdRolledDiagonalBraceSectionName)
                ColdRolledStrutTypeA.StrutCleatSectionName = GetSectionName(ColdRolledDiagonalBraceTypeNameText)
                ColdRolledStrutTypeA.StrutCleatTypeNameText = GetTypeNameText(ColdRolledDiagonalBraceTypeNameText)

                ColdRolledStrutTypeA.StrutCSRotation = ColdRolledDiagonalBraceCSRotation
                ColdRolledStrutTypeA.StrutEndGap = ColdRolledDiagonalBraceEndGap
                ColdRolledStrutTypeA.StrutOffset = ColdRolledDiagonalBraceOffsetZ
                ColdRolledStrutTypeA.StrutRailHoleType = ColdRolledDiagonalBraceRailHoleType
                ColdRolledStrutTypeA.StrutNumHoleOnRail_X = CInt(ColdRolledDiagonalBraceNumHoleOnRail_X)
                ColdRolledStrutTypeA.StrutNumHoleOnRail_Y = CInt(ColdRolledDiagonalBraceNumHoleOnRail_Y)
                ColdRolledStrutTypeA.StrutHolesPitchAlong = ColdRolledDiagonalBracePitchAlong
                ColdRolledStrutTypeA.StrutCleatLength = ColdRolledDiagonalBraceCleatLength
                ColdRolledStrutTypeA.StrutRotationReference = CInt(ColdRolledDiagonalBraceRotationRefer)
                ColdRolledStrutTypeA.StrutCleatRefAxis = ColdRolledDiagonalBraceCleatSectionKey

                ColdRolledStrutTypeA.StrutCleatOffset = ColdRolledDiagonalBraceCleatOffset

                ColdRolledStrutTypeA.StrutCleatRefAxis = ColdRolledDiagonalBraceCleatSectionKey
                ColdRolledStrutTypeA.StrutCleatCSRotation = ColdRolledDiagonalBraceCleatCSRotation
                ColdRolledStrutTypeA.StrutPointRefFactor = ColdRolledDiagMaxRStrutSpace
                ColdRolledStrutTypeA.StrutCleatOffset = ColdRolledDiagonalBraceCleatOffset
                ColdRolledStrutTypeA.StrutNumBolts_X = CInt(ColdRolledDiagonalBraceNumBolts_X)
                ColdRolledStrutTypeA.StrutNumBolts_Y = CInt(ColdRolledDiagonalBraceNumBolts_Y)
                ColdRolledStrutTypeA.StrutBoltsDiameter = ColdRolledDiagonalBraceBoltsDiameter
            End If

            ColdRolledStrutTypeA.Role_Bolts = CRBoltsStrutRole
            ColdRolledStrutTypeA.Role_Weld = WeldRole

            Dim ETTable As OdbcTable
            '***** Eaves tie dimensions----------------------------------
            If Me(P_IS_EAVES_BEAM).Value = 1 OrElse Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 Then
                ETTable = New OdbcTable
                ETTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_ET_Sections")
                ETTable.SetCurrentKey("ET_Roof_" & PurlinSectionName)

                If Me(P_IS_EAVES_BEAM).Value = 1 Then
                    ColdRolledEavesTieTypeA.Initialise(CType(Me, AstRALNELIXRuleBase), EavesBeam)
                ElseIf Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 Then
                    ColdRolledEavesTieTypeA.Initialise(CType(Me, AstRALNELIXRuleBase), RidgeBeam)
                End If

                If Me(P_EAVES_TIE_TYPE).Value = "EavesTieFB" Then
                    ColdRolledEavesTieTypeA.EavesTieSectionName = GetSectionName(CStr(ETTable.GetAt(1)))
                    ColdRolledEavesTieTypeA.EavesTieTypeNameText = GetTypeNameText(CStr(ETTable.GetAt(1)))
                Else
                    ColdRolledEavesTieTypeA.EavesTieSectionName = GetSectionName(CStr(ETTable.GetAt(2)))
                    ColdRolledEavesTieTypeA.EavesTieTypeNameText = GetTypeNameText(CStr(ETTable.GetAt(2)))
                End If

                ColdRolledEavesTieTypeA.EavesTieFBSectionName = GetSectionName(CStr(ETTable.GetAt(3)))
                ColdRolledEavesTieTypeA.EavesTieFBTypeNameText = GetTypeNameText(CStr(ETTable.GetAt(3)))
                ColdRolledEavesTieTypeA.MemberGuageLine1 = PurlinGaugeLine1
                ColdRolledEavesTieTypeA.MemberGuageLine2 = PurlinGaugeLine2
                ColdRolledEavesTieTypeA.MemberThickness = PurlinThickness
                ColdRolledEavesTieTypeA.Role_TIE_Bolts = CRBoltsET_Role
                ColdRolledEavesTieTypeA.Role_EB_Bolts = CRBoltsEB_Role
                ColdRolledEavesTieTypeA.StrutPointRefFactor = ColdRolledDiagonalBracePointRefFactor
                ColdRolledEavesTieTypeA.StrutHolesPitchAlong = ColdRolledDiagonalBracePitchAlong

            End If

            Dim PreviousStrut As StraightBeam
            Dim Strut As StraightBeam

            Dim SagBarDist As Double = 0
            Dim FlangeOffset As Double
            Dim DBCreationFlag As Boolean = True
            Dim SagUpperBool As Boolean
            Dim StaggerPos As Short

            ' The first pass changes the sag bar stagger at each level, so the starting value is
            ' saved here and restored after it for the second pass.
            StaggerPos = ColdRolledStrutTypeB.SagBarsStaggerPosition

            ' First pass: creates diagonal braces at each marked level, passing False as the last
            ' argument where the second pass passes True. Each row is placed at its cumulative
            ' setting-out, and the Boolean result goes into CleatSides(level, row).
            For m_LevelCount = 0 To Me(P_NUMBER_OF_PURLINS).Value - 2
                SagBarDist = 0
                DBCreationFlag = True
                If Me(P_NUMBER_OF_PURLINS).Value = 1 AndAlso m_LevelCount = 0 Then
                    CleatSides(m_LevelCount, 3) = False
                End If
                If CleatSides(m_LevelCount, 3) Then
                    For m_RowCount = 0 To IntI - 1
                        Dim DiagonalRole As Role
                        ' A role name is the configured name, a '#' suffix, then the level and row
                        ' digits. The second pass builds exactly the same names, so both passes
                        ' use the same role for a brace position.
                        DiagonalRole = ConstructionHelpers.ConstructRole(Me("DiagonalBraceModelRoleName").Value & "#4" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                        Common.EnableBeamAttributes(DiagonalRole)
                        ColdRolledDiagonalBraceTypeA.RoleObject = DiagonalRole
                        SagBarDist = SagBarDist + m_SettingOut(m_RowCount)
                        Select Case Me("StrutType").Value
                            Case "RS", "VS"
                                CleatSides(m_LevelCount, m_RowCount) = ColdRolledDiagonalBraceTypeA.CreateDiagonalBrace(SagBarDist, m_SettingOut(m_RowCount), m_SettingOut(m_RowCount + 1), CS, Purlins.Item(m_LevelCount), Purlins.Item(m_LevelCount + 1), False)
                            Case "SB"
                                ' For SB the brace moves by DiagonalBraceOffset in the stagger
                                ' direction: the first row's leading setting-out grows and the
                                ' last row's trailing one shrinks by the same amount. Example:
                                ' offset 50, stagger -1 and one row with setting-outs 3000 and
                                ' 3000 give a distance of 2950, a leading setting-out of 2950 and
                                ' a trailing one of 3050.
                                FlangeOffset = ColdRolledStrutTypeB.DiagonalBraceOffset * ColdRolledStrutTypeB.SagBarsStaggerPosition
                                Dim settingout1, settingout2 As Double
                                If m_RowCount = 0 Then
                                    settingout1 = m_SettingOut(m_RowCount) + FlangeOffset
                                Else
                                    settingout1 = m_SettingOut(m_RowCount)
                                End If
                                If m_RowCount = IntI - 1 Then
                                    settingout2 = m_SettingOut(m_RowCount + 1) - FlangeOffset
                                Else
                                    settingout2 = m_SettingOut(m_RowCount + 1)
                                End If
                                CleatSides(m_LevelCount, m_RowCount) = ColdRolledDiagonalBraceTypeA.CreateDiagonalBrace(SagBarDist + FlangeOffset, settingout1, settingout2, CS, Purlins.Item(m_LevelCount), Purlins.Item(m_LevelCount + 1), False)
                        End Select
                        If CleatSides(m_LevelCount, m_RowCount) = False Then
                            DBCreationFlag = False
                        End If
                    Next m_RowCount
                    ' One message per level reports any row whose brace returned False, formatted
                    ' with the 1-based level and the minimum brace angle.
                    If DBCreationFlag = False Then
                        MsgBox(String.Format(DatabaseUtilities.GetGUIString(83598) & " " & DatabaseUtilities.GetGUIString(83599) & " " & DatabaseUtilities.GetGUIString(83595), Me.LevelCount + 1, Me("MinAngleOfDiagonalBrace").Value), MsgBoxStyle.Information, DatabaseUtilities.GetUPSString(JointDialogCaption))
                    End If
                End If
                ' StaggerPositionFactor multiplies the sign at each level: a factor of -1
                ' alternates sides level by level, and 1 keeps the same side.
                ColdRolledStrutTypeB.SagBarsStaggerPosition = ColdRolledStrutTypeB.SagBarsStaggerPosition * ColdRolledStrutTypeB.StaggerPositionFactor
            Next
            ColdRolledStrutTypeB.SagBarsStaggerPosition = StaggerPos

            ' When every level has braces, the SB brace offset is set to zero, so FlangeOffset is
            ' zero throughout the second pass. With one purlin the loop is empty and Allsame stays
            ' True.
            Dim Allsame As Boolean = True
            For m_LevelCount = 0 To Me(P_NUMBER_OF_PURLINS).Value - 2
                If Not CleatSides(m_LevelCount, 3) Then
                    Allsame = False
                    Exit For
                End If
            Next
            If Allsame Then
                ColdRolledStrutTypeB.DiagonalBraceOffset = 0
            End If

            ' Eaves ties default to the brace location factor minus 0.5, and SB uses the table's
            ' point reference factor instead. RS copies the strut along-X offset when the first
            ' row of level 0 has no successful brace, which includes the case where no brace was
            ' attempted.
            ColdRolledEavesTieTypeA.StrutPointRefFactor = ColdRolledDiagonalBraceTypeA.DBLocationFactor - 0.5
            If Me("StrutType").Value = "SB" Then
                ColdRolledEavesTieTypeA.StrutPointRefFactor = ColdRolledDiagonalBracePointRefFactor
            End If
            If Me("StrutType").Value = "RS" Then
                If CleatSides(0, 0) = False Then
                    ColdRolledEavesTieTypeA.StrutOffsetAlongX = ColdRolledStrutTypeA.StrutOffsetAlongX
                End If
            End If

            ColdRolledEavesTieTypeA.FBCleat = Nothing
            ' Eaves ties along the first purlin, created with SagUpperBool when SB bracing is
            ' incomplete or there is only one purlin. The role suffixes differ from those of the
            ' ridge ties, so the names stay distinct. The test on both neighbouring setting-outs
            ' passes for every row, because the compaction leaves indices 0..IntI all positive.
            If Me(P_IS_EAVES_BEAM).Value = 1 Then
                m_LevelCount = 0
                If (Me("StrutType").Value = "SB" AndAlso Allsame = False) OrElse Me(P_NUMBER_OF_PURLINS).Value = 1 Then
                    SagUpperBool = True
                Else
                    SagUpperBool = False
                End If
                SagBarDist = 0
                If Me(P_EAVES_TIE_POSITION).Value = LEFT Then
                    ColdRolledEavesTieTypeA.EavesTiePosistion = -1
                Else
                    ColdRolledEavesTieTypeA.EavesTiePosistion = 1
                End If
                For m_RowCount = 0 To IntI - 1
                    SagBarDist = SagBarDist + m_SettingOut(m_RowCount)
                    Dim ETRole As Role = ConstructionHelpers.ConstructRole(Me(P_EAVES_TIE_ROLE_NAME).Value & "#5" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(ETRole)
                    ColdRolledEavesTieTypeA.Role_EavesBrace = ETRole
                    Dim ETCleatRole As Role = ConstructionHelpers.ConstructRole(Me(P_ET_CLEAT_ROLE_NAME).Value & "#6" & m_LevelCount & m_RowCount, eClassType.eSpecialPartType, False)
                    Common.EnableSpecialPartAttributes(ETCleatRole)
                    Dim EBCleatRole As Role = ConstructionHelpers.ConstructRole(Me(P_ET_CLEAT_ROLE_NAME).Value & "#7" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(EBCleatRole)

                    ColdRolledEavesTieTypeA.Role_EB_Bracket = ETCleatRole
                    ColdRolledEavesTieTypeA.Role_TIE_Bracket = EBCleatRole
                    If m_SettingOut(m_RowCount) > 0 AndAlso m_SettingOut(m_RowCount + 1) > 0 Then
                        ' Bottom ties use purlin 0 and the cumulative row distance from the near
                        ' rafter.
                        ColdRolledEavesTieTypeA.CreateEavesTie(SagBarDist, Purlins.Item(0), CS, SagUpperBool, ResultObjects)
                    End If
                Next
            End If

            ' Ridge ties are placed from the far rafter: the CS is turned half a turn about Z and
            ' shifted by -RoofBaySpan. After the loop the shift and the rotation are undone in
            ' reverse order, so later steps use the original CS. For SB the point reference factor
            ' is negated for this side.
            If Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 Then
                m_LevelCount = Me(P_NUMBER_OF_PURLINS).Value - 1 'start idx from last purlin
                ColdRolledEavesTieTypeA.Initialise(CType(Me, AstRALNELIXRuleBase), RidgeBeam)
                If Me("StrutType").Value = "SB" Then
                    ColdRolledEavesTieTypeA.StrutPointRefFactor = ColdRolledEavesTieTypeA.StrutPointRefFactor * -1
                End If

                CS.RotateCSAroundZ(Math.PI)
                CS.TranslateCS(ConstructionHelpers.ConstructVector3d(Me(P_ROOF_BAY_SPAN).Value * -1, 0, 0))

                If (Me("StrutType").Value = "SB" AndAlso Allsame = False) OrElse Me(P_NUMBER_OF_PURLINS).Value = 1 Then
                    SagUpperBool = True
                Else
                    SagUpperBool = False
                End If

                SagBarDist = 0
                ' With SB and an odd purlin count, the tie side is multiplied by
                ' StaggerPositionFactor, so with a factor of -1 and Left the side becomes -1
                ' instead of 1.
                Dim AssymetryfactorForLG As Short = 1
                Dim remainder As Integer
                If Me("StrutType").Value = "SB" Then
                    Math.DivRem(CInt(Me(P_NUMBER_OF_PURLINS).Value), 2, remainder)
                    If remainder > 0 Then
                        AssymetryfactorForLG = ColdRolledStrutTypeB.StaggerPositionFactor
                    End If
                End If

                If Me(P_EAVES_TIE_POSITION).Value = LEFT Then
                    ColdRolledEavesTieTypeA.EavesTiePosistion = CShort(1) * AssymetryfactorForLG
                Else
                    ColdRolledEavesTieTypeA.EavesTiePosistion = CShort(-1) * AssymetryfactorForLG
                End If
                ' Rows are walked from the far end, and SagBarDist adds the trailing setting-out,
                ' giving distances measured back from the far rafter. Example: setting-outs 2000,
                ' 2500 and 1500 give 1500 for row 1 and 4000 for row 0, which is 2000 from the
                ' near rafter.
                For m_RowCount = IntI - 1 To 0 Step -1
                    SagBarDist = SagBarDist + m_SettingOut(m_RowCount + 1)

                    Dim ETRole As Role = ConstructionHelpers.ConstructRole(Me(P_EAVES_TIE_ROLE_NAME).Value & "#15" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(ETRole)

                    ColdRolledEavesTieTypeA.Role_EavesBrace = ETRole

                    Dim ETCleatRole As Role = ConstructionHelpers.ConstructRole(Me(P_ET_CLEAT_ROLE_NAME).Value & "#16" & m_LevelCount & m_RowCount, eClassType.eSpecialPartType, False)
                    Common.EnableSpecialPartAttributes(ETCleatRole)

                    Dim EBCleatRole As Role = ConstructionHelpers.ConstructRole(Me(P_ET_CLEAT_ROLE_NAME).Value & "#17" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(EBCleatRole)

                    ColdRolledEavesTieTypeA.Role_EB_Bracket = ETCleatRole
                    ColdRolledEavesTieTypeA.Role_TIE_Bracket = EBCleatRole

                    If m_SettingOut(m_RowCount + 1) > 0 AndAlso m_SettingOut(m_RowCount) > 0 Then
                        ' Ridge ties use the top purlin, index NumberOfPurlins - 1, with distances
                        ' taken in the rotated CS.
                        ColdRolledEavesTieTypeA.CreateEavesTie(SagBarDist, Purlins.Item(Me(P_NUMBER_OF_PURLINS).Value - 1), CS, SagUpperBool, ResultObjects)
                    End If
                Next m_RowCount
                CS.TranslateCS(ConstructionHelpers.ConstructVector3d(CType(Me(P_ROOF_BAY_SPAN).Value, Double), 0, 0))
                CS.RotateCSAroundZ(Math.PI)
            End If

            'This array keeps the created struts
            Dim CreatedStruts(,) As Object
            ' Holds the strut created at each level and row. The next level up takes the one below
            ' it as its previous strut.
            ReDim CreatedStruts(CInt(Me(P_NUMBER_OF_PURLINS).Value - 1), 3)

            Dim UnpairedPurlinFound As Boolean = False
            Dim PassStartLevel As Integer
            Dim StraddlePurlinOffset As String = ""
            ' Column 0 marks a level as straddle-paired (1), normal (0) or unpaired (-1). Column 1
            ' is the number of levels the second pass advances from that level. Every level
            ' defaults to 0 with a step of 1.
            Dim StraddlePurlinOffsetIndex As Integer(,) = New Integer(CInt(Me(P_NUMBER_OF_PURLINS).Value), 3) {}

            'Figure out straddle purlins and potential straddle purlins
            Dim NewThisPurlinSide As Boolean
            Dim StrutStaggerPosition As Integer
            Dim LevelIndex As Integer
            LevelIndex = 0
            While LevelIndex < Me(P_NUMBER_OF_PURLINS).Value
                StraddlePurlinOffsetIndex(LevelIndex, 0) = 0   'start offset
                StraddlePurlinOffsetIndex(LevelIndex, 1) = 1 'Member increment
                LevelIndex = LevelIndex + 1
            End While

            ' On shallow-pitch restrained roofs, adjacent purlins whose flanges face each other
            ' are paired, advancing two levels per pair. Level 0 may stay unpaired; any other
            ' unpaired purlin is reported, and the rule is cancelled after the scan. If the scan
            ' stops on the last purlin, the previous level and the pass start go back to normal:
            ' with three purlins and the first two paired, LevelIndex reaches 2 and entries 1 and
            ' 0 return to 0 with step 1.
            If Me(P_ROOF_CONDITION).Value = "ShallowPitch" AndAlso Me("CladdingType").Value = "Restrained" Then 'Shallow Pitch straddle purlin condition logic.
                LevelIndex = 0
                While LevelIndex < Me(P_NUMBER_OF_PURLINS).Value - 1
                    PassStartLevel = LevelIndex
                    If CheckTwoPurlinFlangeOrient(Purlins.Item(LevelIndex), Purlins.Item(LevelIndex + 1)) Then
                        StraddlePurlinOffsetIndex(LevelIndex, 0) = 1
                        StraddlePurlinOffsetIndex(LevelIndex, 1) = 2
                        LevelIndex = LevelIndex + 2
                    ElseIf LevelIndex = 0 Then
                        StraddlePurlinOffsetIndex(LevelIndex, 0) = 0
                        StraddlePurlinOffsetIndex(LevelIndex, 1) = 1
                        LevelIndex = LevelIndex + 1
                    Else
                        UnpairedPurlinFound = True
                        StraddlePurlinOffsetIndex(LevelIndex, 0) = -1
                        StraddlePurlinOffsetIndex(LevelIndex, 1) = 2
                        StraddlePurlinOffset = DatabaseUtilities.GetGUIString(83938) & " " & CStr(LevelIndex + 1)
                        ThisJoint.DisplayStringMessage(StraddlePurlinOffset, False)
                        LevelIndex = LevelIndex + 2
                    End If
                    If LevelIndex = Me(P_NUMBER_OF_PURLINS).Value - 1 Then
                        StraddlePurlinOffsetIndex(LevelIndex - 1, 0) = 0
                        StraddlePurlinOffsetIndex(LevelIndex - 1, 1) = 1
                        If LevelIndex > 0 AndAlso StraddlePurlinOffsetIndex(PassStartLevel, 0) <> -1 Then
                            StraddlePurlinOffsetIndex(PassStartLevel, 0) = 0
                            StraddlePurlinOffsetIndex(PassStartLevel, 1) = 1
                        End If
                    End If
                End While
                If UnpairedPurlinFound = True Then
                    Throw New CancelRuleException("Selected purlins' orientation is not suit for the Swallow Pitch")
                End If
            End If

            ' If the eaves tie helper ended up with a flat-bar cleat, it is passed to the brace
            ' helper. The brace helper's flag is cleared after the first RS/VS brace of the second
            ' pass.
            If ColdRolledEavesTieTypeA.IsFBCleat Then
                ColdRolledDiagonalBraceTypeA.FBCleat = ColdRolledEavesTieTypeA.FBCleat
                ColdRolledDiagonalBraceTypeA.IsFBCleat = ColdRolledEavesTieTypeA.IsFBCleat
            End If

            ColdRolledDiagonalBraceTypeA.MemberThickness = PurlinThickness
            m_LevelCount = 0 'Draw the Struts and Diagonal Braces for all Purlins.
            ' Second pass: walks purlin levels by the step in StraddlePurlinOffsetIndex, so the
            ' upper purlin of a pair is not visited on its own. SagUpperBool here means the level
            ' starts a straddle pair.
            While m_LevelCount <= Me(P_NUMBER_OF_PURLINS).Value - 1
                If StraddlePurlinOffsetIndex(m_LevelCount, 0) = 1 Then
                    SagUpperBool = True
                Else
                    SagUpperBool = False
                End If
                StraddlePurlinOffset = "None"
                ' AndAlso binds tighter than OrElse, so this reads: (bottom level with an eaves
                ' beam and a tie type other than EavesTieRBOnly) or any cantilever. In that case
                ' the eaves tie side is passed to CreateStrut instead of None. The next test does
                ' the same for the top level with a ridge beam.
                If m_LevelCount = 0 AndAlso Me(P_IS_EAVES_BEAM).Value = 1 AndAlso Me(P_EAVES_TIE_TYPE).Value <> "EavesTieRBOnly" OrElse Me(P_IS_CANTILEVER).Value = 1 Then
                    StraddlePurlinOffset = Me(P_EAVES_TIE_POSITION).Value
                End If
                If m_LevelCount = Me(P_NUMBER_OF_PURLINS).Value - 1 AndAlso Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 AndAlso Me(P_EAVES_TIE_TYPE).Value <> "EavesTieRBOnly" OrElse Me(P_IS_CANTILEVER).Value = 1 Then
                    StraddlePurlinOffset = Me(P_EAVES_TIE_POSITION).Value
                End If
                Dim CurrentPurlin As StraightBeam = Purlins.Item(m_LevelCount)
                Dim SecondPurlin As StraightBeam
                ' At the top level there is no next purlin: SecondPurlin is Nothing and
                ' NewThisPurlinSide is False.
                If m_LevelCount < Me(P_NUMBER_OF_PURLINS).Value - 1 AndAlso Me(P_NUMBER_OF_PURLINS).Value > 1 Then
                    NewThisPurlinSide = True
                    SecondPurlin = Purlins.Item(m_LevelCount + 1)
                Else
                    NewThisPurlinSide = False
                    SecondPurlin = Nothing
                End If
                ' For SB, two consecutive braced levels flip the sag bar stagger once more, on top
                ' of the per-level flip at the end of each level.
                If m_LevelCount > 0 AndAlso Me("StrutType").Value = "SB" AndAlso CleatSides(m_LevelCount, 3) AndAlso CleatSides(m_LevelCount - 1, 3) Then
                    ColdRolledStrutTypeB.SagBarsStaggerPosition = ColdRolledStrutTypeB.SagBarsStaggerPosition * ColdRolledStrutTypeB.StaggerPositionFactor
                End If

                Dim StrutDist As Double = 0
                For m_RowCount = 0 To IntI - 1
                    Dim DiagonalRole As Role
                    DiagonalRole = ConstructionHelpers.ConstructRole(Me("DiagonalBraceModelRoleName").Value & "#4" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(DiagonalRole)
                    ColdRolledDiagonalBraceTypeA.RoleObject = DiagonalRole
                    ' The strut below in the same row is passed as PreviousStrut; at level 0
                    ' nothing is assigned, so it is still Nothing there.
                    If m_LevelCount > 0 Then PreviousStrut = CreatedStruts(m_LevelCount - 1, m_RowCount)
                    ' Rows below the middle get -1, the middle row 0 and rows above it 1. The
                    ' division is floating-point, so with IntI = 2 the midpoint is 1.5 and the
                    ' rows get -1 and 1, while a single row gets 0.
                    If m_RowCount + 1 > (IntI + 1) / 2 Then
                        StrutStaggerPosition = 1
                    ElseIf m_RowCount + 1 = (IntI + 1) / 2 Then
                        StrutStaggerPosition = 0
                    Else
                        StrutStaggerPosition = -1
                    End If
                    StrutDist = StrutDist + m_SettingOut(m_RowCount)
                    Dim StrutRole As Role
                    Dim StrutFixingRole As Role
                    StrutRole = ConstructionHelpers.ConstructRole(Me("StrutModelRoleName").Value & "#2" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(StrutRole)
                    ColdRolledStrutTypeA.Role_Struts = StrutRole
                    StrutFixingRole = ConstructionHelpers.ConstructRole(Me("StrutFixingModelRoleName").Value & "#3" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                    Common.EnableBeamAttributes(StrutFixingRole)
                    ColdRolledStrutTypeA.Role_Strut_Components = StrutFixingRole

                    ' Both setting-outs around the row must be positive.
                    If m_SettingOut(m_RowCount) > 0 AndAlso m_SettingOut(m_RowCount + 1) > 0 Then
                        Select Case Me("StrutType").Value
                            Case "RS", "VS"
                                If CleatSides(m_LevelCount, 3) Then 'Create a cleat on the second purlin
                                    ' RS/VS braces are created again at the same cumulative
                                    ' distance with True as the last argument, and the result
                                    ' overwrites the first-pass entry in CleatSides.
                                    CleatSides(m_LevelCount, m_RowCount) = ColdRolledDiagonalBraceTypeA.CreateDiagonalBrace(StrutDist, m_SettingOut(m_RowCount), m_SettingOut(m_RowCount + 1), CS, CurrentPurlin, SecondPurlin, True)
                                    ColdRolledDiagonalBraceTypeA.IsFBCleat = False
                                End If
                                ' For a straddle pair, one strut goes on the current purlin
                                ' towards the second. A second CreateStrut call then places a
                                ' strut on the second purlin, with no further purlin, level + 1 as
                                ' its level and True as the final flag. The eaves tie side is
                                ' worked out again for level + 1 between the two calls.
                                If SagUpperBool Then
                                    StraddlePurlinOffset = "None"
                                    If m_LevelCount = 0 AndAlso Me(P_IS_EAVES_BEAM).Value = 1 AndAlso Me(P_EAVES_TIE_TYPE).Value <> "EavesTieRBOnly" OrElse Me(P_IS_CANTILEVER).Value = 1 Then
                                        StraddlePurlinOffset = Me(P_EAVES_TIE_POSITION).Value
                                    End If
                                    If m_LevelCount = Me(P_NUMBER_OF_PURLINS).Value - 1 AndAlso Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 AndAlso Me(P_EAVES_TIE_TYPE).Value <> "EavesTieRBOnly" OrElse Me(P_IS_CANTILEVER).Value = 1 Then
                                        StraddlePurlinOffset = Me(P_EAVES_TIE_POSITION).Value
                                    End If
                                    ColdRolledStrutTypeA.CreateStrut(StrutDist, CurrentPurlin, SecondPurlin, CS, NewThisPurlinSide, m_LevelCount, CleatSides(m_LevelCount, 3), Strut, PreviousStrut, StrutStaggerPosition, m_RowCount, StraddlePurlinOffset, False, False)
                                    CreatedStruts(m_LevelCount, m_RowCount) = Strut
                                    StraddlePurlinOffset = "None"
                                    If m_LevelCount + 1 = 0 AndAlso Me(P_IS_EAVES_BEAM).Value = 1 AndAlso Me(P_EAVES_TIE_TYPE).Value <> "EavesTieRBOnly" OrElse Me(P_IS_CANTILEVER).Value = 1 Then
                                        StraddlePurlinOffset = Me(P_EAVES_TIE_POSITION).Value
                                    End If

                                    If m_LevelCount + 1 = Me(P_NUMBER_OF_PURLINS).Value - 1 AndAlso Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 AndAlso Me(P_EAVES_TIE_TYPE).Value <> "EavesTieRBOnly" OrElse Me(P_IS_CANTILEVER).Value = 1 Then
                                        StraddlePurlinOffset = Me(P_EAVES_TIE_POSITION).Value
                                    End If
                                    ColdRolledStrutTypeA.CreateStrut(StrutDist, SecondPurlin, Nothing, CS, False, m_LevelCount + 1, CleatSides(m_LevelCount + 1, 3), Strut, Strut, StrutStaggerPosition, m_RowCount, StraddlePurlinOffset, False, True)
                                Else
                                    ' Outside a pair, a non-zero StrutOffsetAlongX from the DDB
                                    ' branch replaces the row-based stagger with its own sign.
                                    If ColdRolledStrutTypeA.StrutOffsetAlongX > 0 Then
                                        StrutStaggerPosition = 1
                                    ElseIf ColdRolledStrutTypeA.StrutOffsetAlongX < 0 Then
                                        StrutStaggerPosition = -1
                                    End If
                                    ColdRolledStrutTypeA.CreateStrut(StrutDist, CurrentPurlin, SecondPurlin, CS, NewThisPurlinSide, m_LevelCount, CleatSides(m_LevelCount, 3), Strut, PreviousStrut, StrutStaggerPosition, m_RowCount, StraddlePurlinOffset, False, False)
                                    CreatedStruts(m_LevelCount, m_RowCount) = Strut
                                End If
                            ' SB: at a braced level the brace and strut are shifted by
                            ' FlangeOffset, as in the first pass. A level without braces directly
                            ' above a braced one gets a closing strut on its own purlin, with no
                            ' second purlin and True as the final flag. FlangeOffset is not
                            ' recalculated there and keeps the last value assigned.
                            Case "SB"
                                If CleatSides(m_LevelCount, 3) Then 'Cleat exists on the first bay at level 1,2,3
                                    FlangeOffset = ColdRolledStrutTypeB.DiagonalBraceOffset * ColdRolledStrutTypeB.SagBarsStaggerPosition
                                    Dim settingout1, settingout2 As Double
                                    If m_RowCount = 0 Then
                                        settingout1 = m_SettingOut(m_RowCount) + FlangeOffset
                                    Else
                                        settingout1 = m_SettingOut(m_RowCount)
                                    End If
                                    If m_RowCount = IntI - 1 Then
                                        settingout2 = m_SettingOut(m_RowCount + 1) - FlangeOffset
                                    Else
                                        settingout2 = m_SettingOut(m_RowCount + 1)
                                    End If
                                    CleatSides(m_LevelCount, m_RowCount) = ColdRolledDiagonalBraceTypeA.CreateDiagonalBrace(StrutDist + FlangeOffset, settingout1, settingout2, CS, CurrentPurlin, SecondPurlin, True)
                                    If CleatSides(m_LevelCount, 3) Then
                                        ColdRolledStrutTypeA.CreateStrut(StrutDist + FlangeOffset, CurrentPurlin, SecondPurlin, CS, NewThisPurlinSide, m_LevelCount, CleatSides(m_LevelCount, 3), Strut, PreviousStrut, StrutStaggerPosition, m_RowCount, "None", False, False)
                                        CreatedStruts(m_LevelCount, m_RowCount) = Strut
                                    End If
                                End If
                                If m_LevelCount > 0 AndAlso CleatSides(m_LevelCount, 3) = False AndAlso CleatSides(m_LevelCount - 1, 3) Then
                                    ColdRolledStrutTypeA.CreateStrut(StrutDist + FlangeOffset, CurrentPurlin, Nothing, CS, False, m_LevelCount, False, Strut, PreviousStrut, StrutStaggerPosition, m_RowCount, "None", False, True)
                                End If

                                'sagbars creation
                                Dim SagCreationFlag As Boolean = False
                                ' SagCreationFlag True suppresses sag bars. That happens at a
                                ' braced bottom level with no eaves beam, and at the top level
                                ' above a braced level with no ridge beam. With a single purlin
                                ' the flag is forced False, so sag bars are created.
                                If m_LevelCount = 0 AndAlso CleatSides(0, 3) = True AndAlso Me(P_IS_EAVES_BEAM).Value = 0 Then SagCreationFlag = True
                                If Me(P_NUMBER_OF_PURLINS).Value > 1 AndAlso m_LevelCount = Me(P_NUMBER_OF_PURLINS).Value - 1 AndAlso CleatSides(m_LevelCount - 1, 3) = True AndAlso Me(P_IS_RIDGE_EAVES_BEAM).Value = 0 Then SagCreationFlag = True
                                If Me(P_NUMBER_OF_PURLINS).Value = 1 Then SagCreationFlag = False
                                If Not SagCreationFlag = True Then
                                    Dim SagbarsRole As Role
                                    SagbarsRole = ConstructionHelpers.ConstructRole(Me(P_SAGBAR_ROLE_NAME).Value & "#1" & m_LevelCount & m_RowCount, eClassType.eStraightBeamType, False)
                                    Common.EnableBeamAttributes(SagbarsRole)
                                    ColdRolledStrutTypeB.Role_Struts = SagbarsRole
                                    ' Sag bars get their own role per level and row; SecondPurlin
                                    ' is Nothing at the top level.
                                    ColdRolledStrutTypeB.CreateSagBars(StrutDist, CurrentPurlin, SecondPurlin, CS, ResultObjects, m_LevelCount, CleatSides(m_LevelCount, 3))
                                End If
                        End Select
                    End If
                Next m_RowCount
                ' Applies the per-level stagger flip, then advances by the pair-aware step: 1
                ' normally, 2 from the start of a straddle pair.
                ColdRolledStrutTypeB.SagBarsStaggerPosition = ColdRolledStrutTypeB.SagBarsStaggerPosition * ColdRolledStrutTypeB.StaggerPositionFactor
                m_LevelCount = m_LevelCount + StraddlePurlinOffsetIndex(m_LevelCount, 1)
            End While
            ' Writes back, as 1-based numbers, only the braced levels that came from the user's
            ' list and not from the standard list. Braces at indices 0 and 2 from the user give
            ' 1,3. The trailing comma is cut when the string is non-empty, because a non-zero
            ' Length converts to True.
            Dim DiagonalBracePurlinLevels As String = ""
            For m_LevelCount = 0 To Me(P_NUMBER_OF_PURLINS).Value - 2
                If CleatSides(m_LevelCount, 3) AndAlso CleatSides(m_LevelCount, 4) = False Then
                    CleatSides(m_LevelCount, 3) = True
                    DiagonalBracePurlinLevels = DiagonalBracePurlinLevels & (m_LevelCount + 1).ToString & ","
                Else
                    CleatSides(m_LevelCount, 3) = False
                End If
            Next
            If DiagonalBracePurlinLevels.Length Then
                DiagonalBracePurlinLevels = DiagonalBracePurlinLevels.Substring(0, DiagonalBracePurlinLevels.Length - 1)
            End If
            Me(P_DIAGONAL_BRACE_PURLIN_LEVELS).Value = DiagonalBracePurlinLevels

        Catch e As Exception
            ' The message is shown in the joint before the exception is thrown again to the
            ' caller.
            ThisJoint.DisplayStringMessage(e.Message, False)
            Throw e
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Sets the dialog caption and prompt from the resource id. It then adds the restraint page, or
    ''' the cantilever page for a cantilever; the eaves tie page only when there is an eaves or
    ''' ridge beam; and the diagonal brace page only when there is more than one purlin. The base
    ''' pages follow. Any failure shows a message and cancels the rule.
    ''' </summary>
    Public Overrides Sub GetUserPages(ByVal pagesRet As RulePageArray,
                                     ByVal pPropSheetData As PropertySheetData)
        Try
            Me.ApplicationPrompt = m_JointDialogCaption
            Me.Dialogs.MainTitle = m_JointDialogCaption
            Me.Dialogs.FirstPageBitmap = 20970
            If Me(P_IS_CANTILEVER).Value = 0 Then
                Me.Dialogs.Add(New MineliaRoofRestraintSystemPage(), 83815)
            Else
                Me.Dialogs.Add(New MineliaRoofCantileverSystemPage(), 83910)
            End If

            If Me(P_IS_EAVES_BEAM).Value = 1 OrElse Me(P_IS_RIDGE_EAVES_BEAM).Value = 1 Then
                Me.Dialogs.Add(New MineliaRoofEavesTiePage(), 83909)
            End If

            If Me(P_NUMBER_OF_PURLINS).Value > 1 Then
                Me.Dialogs.Add(New DiagonalBracesPage(), 83936)
            End If

            MyBase.GetUserPages(pagesRet, pPropSheetData)

        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, DatabaseUtilities.GetUPSString(JointDialogCaption))
            Throw New CancelRuleException()
        End Try

    End Sub
#End Region

#Region "IO"
    ''' <summary>
    ''' Filing is delegated to the base class. A failure is shown in a message box and is not thrown
    ''' again.
    ''' </summary>
    Public Overrides Sub InField(ByVal pFiler As IFiler)
        Try
            MyBase.InField(pFiler)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, DatabaseUtilities.GetUPSString(JointDialogCaption))
        End Try
    End Sub
    Public Overrides Sub OutField(ByVal pFiler As IFiler)
        Try
            MyBase.OutField(pFiler)
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, DatabaseUtilities.GetUPSString(JointDialogCaption))
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Names the combo-list and support tables to export with the rule, all with the combo-list
    ''' table export type.
    ''' </summary>
    Public Overrides Sub GetExportData(ByVal pExportFiler As IRuleExportFiler)
        pExportFiler.ExportData("UK_CMB_AntiSagStrutSysType_2", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_RestraintType_5", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_Side_Types_2", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_Side_Types_2", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_EavesTieType", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_BracketType", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_Side_Types_4", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_CMB_RestraintType_6", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_SPT_ColdRolledAccessories", eRuleExportDataType.eComboListTableExportData)
        pExportFiler.ExportData("UK_SPT_ColdRolledAccessoriesStds", eRuleExportDataType.eComboListTableExportData)
    End Sub

    ''' <summary>
    ''' Overridable hook for the purlin check. The table is ByRef, and CreateMyObjects reads its
    ''' current row right after this call. The manufacturer name and the existence column are passed
    ''' through unchanged.
    ''' </summary>
    Protected Overridable Sub PurlinsValidation(ByVal Members As AstObjectsArr, ByRef MembersTable As OdbcTable, ByVal MemberExistColumnNumber As Integer)
        Common.ColdRolledMebersValidation(Members, MembersTable, ManufacturerName, MemberExistColumnNumber)
    End Sub

    ''' <summary>
    ''' Coordinate system from two rafters and a purlin. The origin is where the line through the
    ''' first purlin's end centre, along the purlin axis, meets the plane through the first rafter's
    ''' end centre normal to that axis. X runs from that plane to the second rafter's end centre,
    ''' and that distance becomes RoofBaySpan: rafters 6000 apart along the purlin give 6000. Z is X
    ''' crossed with the first rafter's axis, flipped to point upward, and Y completes the frame.
    ''' </summary>
    Protected Overridable Function SetupCS(ByVal FirstRafter As StraightBeam, ByVal SecondRafter As StraightBeam, ByVal FirstPurlin As StraightBeam) As CS3d
        Dim CS As CS3d = New CS3dClass
        Dim PnMirror As plane = New planeClass
        Dim VcMirroredY As Vector3d = New Vector3dClass
        Dim PtMirroredY As Point3d = New Point3dClass

        PtMirroredY.setFrom(GeometryHelpers.CrossSectionCentre(FirstRafter, eBeamEnd.eBeamEnd_E))          'Point 1 
        VcMirroredY.setFrom(FirstPurlin.getSysCSStart.XAxis)
        PnMirror.CreateFromPointAndNormal(PtMirroredY, VcMirroredY)
        Dim PtMirrored As Point3d = New Point3dClass
        PtMirrored.setFrom(GeometryHelpers.CrossSectionCentre(FirstPurlin, eBeamEnd.eBeamEnd_E))
        CS.Origin = GeometryHelpers.IntersectionOfAxisAndPlane(PtMirrored, VcMirroredY, PnMirror)

        Dim Vector As Vector3d = New Vector3dClass
        Dim Rafter1Point As Point3d = New Point3dClass
        Dim Rafter2Point As Point3d = New Point3dClass
        Rafter2Point.setFrom(GeometryHelpers.CrossSectionCentre(SecondRafter, eBeamEnd.eBeamEnd_E))
        Rafter1Point.setFrom(Rafter2Point)
        Rafter1Point.orthoProject(PnMirror)
        Vector = Rafter2Point.Subtract(Rafter1Point)
        Me(P_ROOF_BAY_SPAN).Value = Vector.Length
        Vector.Normalize()
        CS.XAxis = Vector

        Dim ZVector As Vector3d = New Vector3dClass
        ZVector = Vector.CrossProduct(FirstRafter.getSysCSStart.XAxis)
        ZVector.Normalize()
        ' Forcing a non-negative global z component makes the up side independent of the rafter's
        ' direction.
        If ZVector.z < 0 Then ZVector.Multiply(-1)
        CS.ZAxis = ZVector
        CS.YAxis = ZVector.CrossProduct(Vector)

        SetupCS = CS
    End Function


    ''' <summary>
    ''' Coordinate system from one purlin. Z is the Z of the purlin's mirrored CS, reversed if the
    ''' first rafter's end centre has positive z in that frame. X is the purlin axis and Y = Z x X.
    ''' The origin is the purlin's end centre projected onto the first rafter's plane, then moved
    ''' half the purlin depth along -Z, for example 100 for a section 200 deep.
    ''' </summary>
    Protected Overridable Function SetupCS(ByVal FirstPurlin As StraightBeam, ByVal IsCantilever As Integer, ByRef Rafters As AstObjectsArr) As CS3d
        Dim CS As CS3d = New CS3dClass
        Dim FirstRafter As StraightBeam = Rafters.Item(0)
        Dim RafterObj As StraightBeam
        If Rafters.Count > 1 Then
            RafterObj = Rafters.Item(1)
        Else
            RafterObj = Rafters.Item(0)
        End If
        Dim ZVector As Vector3d = New Vector3dClass
        Dim firstpurlincs As CS3d = FirstPurlin.getSysCSStart
        Call GeometryHelpers.SetMirrCS(FirstPurlin, firstpurlincs)

        ZVector.setFrom(firstpurlincs.ZAxis)
        ZVector.Normalize()

        Dim Pt1 As Point3d = New Point3dClass
        Dim Pt2 As Point3d = GeometryHelpers.CrossSectionCentre(FirstRafter, eBeamEnd.eBeamEnd_E)
        Pt1.setFrom(Pt2)
        Pt1.TransformBy(firstpurlincs.Matrix3d.Inverse)
        If Pt1.z > 0 Then
            ZVector.Multiply(-1)
        End If
        ZVector.Normalize()

        Dim XVector As Vector3d = New Vector3dClass
        XVector.setFrom(firstpurlincs.XAxis)
        XVector.Normalize()
        Dim YVector As Vector3d = New Vector3dClass
        YVector.setFrom(ZVector.CrossProduct(XVector))
        YVector.Normalize()
        CS.XAxis = XVector
        CS.YAxis = YVector
        CS.ZAxis = ZVector
        ' A half turn about Z reverses X and Y and keeps Z, so Y ends up with a non-negative
        ' global z component.
        If YVector.z < 0 Then

            CS.RotateCSAroundZ(Math.PI)

        End If


        Dim pt3 As Point3d = New Point3dClass

        ' Translate CS to member
        Dim firstpurlinCP As Point3d = GeometryHelpers.CrossSectionCentre(FirstPurlin, eBeamEnd.eBeamEnd_E)
        Dim Pl As plane = New planeClass
        Pl.CreateFromPointAndNormal(Pt2, XVector)
        firstpurlinCP.orthoProject(Pl)
        pt3.setFrom(firstpurlinCP)
        CS.Origin = pt3

        Dim rafterCP As Point3d = New Point3dClass
        ' Outside a cantilever, if the second rafter lies at negative local x, the origin moves
        ' onto the second rafter's plane and Rafters is replaced with the rafters swapped, so X
        ' points from the origin rafter to the other. RoofBaySpan is the distance from the second
        ' rafter's end centre to the first rafter's plane. A cantilever leaves the span to
        ' CantileverValidations.
        If IsCantilever = 0 Then
            rafterCP = GeometryHelpers.CrossSectionCentre(RafterObj, eBeamEnd.eBeamEnd_E)
            Pt1.setFrom(rafterCP)
            Pt1.TransformBy(CS.Matrix3d.Inverse())
            If Pt1.x < 0 Then
                Pl.CreateFromPointAndNormal(rafterCP, XVector)
                firstpurlinCP.orthoProject(Pl)
                pt3.setFrom(firstpurlinCP)
                CS.Origin = pt3
                Rafters = ThisJoint.CreateObjectsArray()
                Rafters.Add(RafterObj)
                Rafters.Add(FirstRafter)
            End If
            Pl.CreateFromPointAndNormal(Pt2, XVector)
            Dim CantileverPoint As Point3d = New Point3dClass
            CantileverPoint.setFrom(rafterCP)
            CantileverPoint.orthoProject(Pl)
            Me(P_ROOF_BAY_SPAN).Value = CantileverPoint.DistanceTo(rafterCP)
        End If
        Dim Vector As Vector3d = New Vector3dClass
        Vector.setFrom(CS.ZAxis())
        Vector.Multiply(FirstPurlin.getProfType.getGeometricalData(eProfCommonData.cdProfileDepth) * -0.5)
        pt3.Add(Vector)
        CS.Origin = pt3

        SetupCS = CS

    End Function
    ''' <summary>
    ''' Coordinate system from two purlins, or from a purlin and the eaves beam. Z comes from the
    ''' first purlin as in the one-purlin overload. The direction from the first purlin's origin to
    ''' the second's, with its purlin-axis and Z components removed, becomes Y; X is Y x Z, and a
    ''' half turn about Z is applied when Y points downward. Origin placement, the rafter swap, the
    ''' span and the half-depth shift follow the one-purlin overload, with this X in place of the
    ''' purlin axis.
    ''' </summary>
    Protected Overridable Function SetupCS(ByVal FirstPurlin As StraightBeam, ByVal SecondPurlin As StraightBeam, ByVal IsCantilever As Integer, ByRef Rafters As AstObjectsArr) As CS3d
        Dim cs1 As CS3d = New CS3dClass
        Dim FirstRafter As StraightBeam = Rafters.Item(0)
        Dim RafterObj As StraightBeam
        If Rafters.Count > 1 Then
            RafterObj = Rafters.Item(1)
        Else
            RafterObj = Rafters.Item(0)
        End If
        Dim ZVector As Vector3d = New Vector3dClass
        ' PhysicalCSStart is pulled back by StartLengthOffset along the purlin axis before
        ' mirroring, so the origin takes the start length offset into account.
        Dim cs As CS3d = FirstPurlin.PhysicalCSStart
        Dim XVector As Vector3d = New Vector3dClass
        XVector.setFrom(cs.XAxis)
        XVector.Normalize()
        XVector.Multiply(-FirstPurlin.StartLengthOffset)
        cs.Origin.Add(XVector)
        Call GeometryHelpers.SetMirrCS(FirstPurlin, cs)

        ZVector.setFrom(cs.ZAxis)
        ZVector.Normalize()

        Dim Pt1 As Point3d = New Point3dClass
        Dim Pt2 As Point3d = GeometryHelpers.CrossSectionCentre(FirstRafter, eBeamEnd.eBeamEnd_E)
        Pt1.setFrom(Pt2)
        Pt1.TransformBy(cs.Matrix3d.Inverse)
        If Pt1.z > 0 Then
            ZVector.Multiply(-1)
        End If
        ZVector.Normalize()

        'Check the second purlin flange orientation
        Dim cs2 As CS3d = SecondPurlin.PhysicalCSStart
        XVector.setFrom(cs2.XAxis)
        XVector.Normalize()
        XVector.Multiply(-SecondPurlin.StartLengthOffset)
        cs.Origin.Add(XVector)
        Call GeometryHelpers.SetMirrCS(SecondPurlin, cs2)

        'Check YVector direction
        Dim Pt12, Pt22 As Point3d
        Pt12 = New Point3d
        Pt22 = New Point3d
        Pt12.setFrom(cs.Origin)
        Pt22.setFrom(cs2.Origin)
        Dim PurlinV As Vector3d
        PurlinV = Pt22.Subtract(Pt12)
        Dim Pl1 As plane
        Pl1 = New plane
        Pl1.CreateFromPointAndNormal(cs.Origin, cs.XAxis)
        PurlinV.Project(Pl1)
        PurlinV.Normalize()
        Pl1.CreateFromPointAndNormal(cs.Origin, cs.ZAxis)
        PurlinV.Project(Pl1)
        PurlinV.Normalize()

        Dim YVectorForPurlin As Vector3d = New Vector3dClass
        YVectorForPurlin.setFrom(PurlinV)

        Dim YVector As Vector3d = New Vector3dClass
        YVector.setFrom(YVectorForPurlin.CrossProduct(ZVector))
        YVector.Normalize()

        cs1.XAxis = YVector
        cs1.YAxis = YVectorForPurlin
        cs1.ZAxis = ZVector
        If YVectorForPurlin.z < 0 Then
            cs1.RotateCSAroundZ(Math.PI)
        End If

        ' Translate CS to member
        Dim pt As Point3d = New Point3dClass
        Dim firstpurlincp As Point3d = GeometryHelpers.CrossSectionCentre(FirstPurlin, eBeamEnd.eBeamEnd_E)
        Dim Pl As plane = New planeClass
        Pl.CreateFromPointAndNormal(Pt2, YVector)
        firstpurlincp.orthoProject(Pl)
        pt.setFrom(firstpurlincp)
        cs1.Origin = pt

        Dim rafterCP As Point3d = New Point3dClass
        If IsCantilever = 0 Then
            rafterCP = GeometryHelpers.CrossSectionCentre(RafterObj, eBeamEnd.eBeamEnd_E)
            Pt1.setFrom(rafterCP)
            Pt1.TransformBy(cs1.Matrix3d.Inverse())
            If Pt1.x < 0 Then
                Pl.CreateFromPointAndNormal(rafterCP, YVector)
                firstpurlincp.orthoProject(Pl)
                pt.setFrom(firstpurlincp)
                cs1.Origin = pt
                Rafters = ThisJoint.CreateObjectsArray()
                Rafters.Add(RafterObj)
                Rafters.Add(FirstRafter)
            End If
            Pl.CreateFromPointAndNormal(Pt2, YVector)
            Dim CantileverPoint As Point3d = New Point3dClass
            CantileverPoint.setFrom(rafterCP)
            CantileverPoint.orthoProject(Pl)
            Me(P_ROOF_BAY_SPAN).Value = CantileverPoint.DistanceTo(rafterCP)
        End If
        Dim Vector As Vector3d = New Vector3dClass
        Vector.setFrom(cs1.ZAxis())
        Vector.Multiply(FirstPurlin.getProfType.getGeometricalData(eProfCommonData.cdProfileDepth) * -0.5)
        pt.Add(Vector)
        cs1.Origin = pt
        SetupCS = cs1
    End Function

    ''' <summary>
    ''' Finds the nearest purlin stub end on each side of the rafter and decides on which side a
    ''' cantilever restraint fits. The rafter frame is turned so that Z and X point upward, then
    ''' turned a quarter turn about Z. Each stub's ends, extended by its start and end length
    ''' offsets, are expressed in that frame, and the smaller and larger x become the stub's left
    ''' and right ends.
    ''' </summary>
    Private Function CantileverValidations(ByVal Rafter As StraightBeam, ByVal Stubs As AstObjectsArr, ByVal IsSetDefault As Boolean)
        Dim rafter_cs As CS3d = New CS3dClass
        rafter_cs = Rafter.getSysCSStart()
        GeometryHelpers.SetMirrCS(Rafter, rafter_cs)

        ' Both turns keep the rafter frame pointing up: a half turn about X if Z points down, then
        ' a half turn about Z if X points down.
        If rafter_cs.ZAxis.z < 0 Then
            rafter_cs.RotateCSAroundX(Math.PI)
        End If

        If rafter_cs.XAxis.z < 0 Then
            rafter_cs.RotateCSAroundZ(Math.PI)
        End If

        rafter_cs.RotateCSAroundZ(-Math.PI / 2)

        ' The arrays get Stubs.Count + 1 slots because VB array bounds are upper indices; only
        ' indices 0 to Count - 1 are filled.
        Dim MinStubPoints(Stubs.Count) As Point3d  'Use to find out the minimum distance between restraints and rafter
        Dim MaxStubPoints(Stubs.Count) As Point3d  'Max point to stub ends and valid for cantilever type2 with more then one purlins

        Dim i As Integer = 0
        Dim StEnd As Point3d = New Point3d
        Dim StStart As Point3d = New Point3d
        Dim Vc As Vector3d = New Vector3d
        For Each st As StraightBeam In Stubs
            StStart.setFrom(st.StartPoint)
            Vc.setFrom(st.cs.XAxis)
            Vc.Normalize()
            Vc.Multiply(-st.StartLengthOffset)
            StStart.Add(Vc)
            StStart.TransformBy(rafter_cs.Matrix3d.Inverse)
            StEnd.setFrom(st.EndPoint)
            Vc.setFrom(st.cs.XAxis)
            Vc.Normalize()
            Vc.Multiply(st.EndLengthOffset)
            StEnd.Add(Vc)
            StEnd.TransformBy(rafter_cs.Matrix3d.Inverse)
            MinStubPoints(i) = New Point3d
            MaxStubPoints(i) = New Point3d
            If StStart.x < StEnd.x Then
                MinStubPoints(i).setFrom(StStart)
                MaxStubPoints(i).setFrom(StEnd)
            Else
                MinStubPoints(i).setFrom(StEnd)
                MaxStubPoints(i).setFrom(StStart)
            End If
            i = i + 1
        Next
        ' Starting from the first stub, each side keeps the end with the smallest absolute x
        ' together with its signed x.
        Dim LeftStubEndDistance As Single = Math.Abs(MinStubPoints(0).x)
        Dim RightStubEndDistance As Single = Math.Abs(MaxStubPoints(0).x)
        Dim ActualLeftStubEndDistance As Single = MinStubPoints(0).x
        Dim ActualRightStubEndDistance As Single = MaxStubPoints(0).x
        For i = 1 To Stubs.Count - 1
            If LeftStubEndDistance > Math.Abs(MinStubPoints(i).x) Then
                LeftStubEndDistance = Math.Abs(MinStubPoints(i).x)
                ActualLeftStubEndDistance = MinStubPoints(i).x
            End If

            If RightStubEndDistance > Math.Abs(MaxStubPoints(i).x) Then
                RightStubEndDistance = Math.Abs(MaxStubPoints(i).x)
                ActualRightStubEndDistance = MaxStubPoints(i).x
            End If
        Next

        m_LeftStubEndDistance = LeftStubEndDistance
        m_RightStubEndDistance = RightStubEndDistance

        'If there is no stubs next to the rafter or restraints end point is further then rafter the stub will be available
        If m_LeftStubEndDistance < Me(P_CANTILEVER_RESTRAINT_OFFSET).Value + Rafter.getProfType.getGeometricalData(eProfCommonData.cdFlangeWidth) OrElse ActualLeftStubEndDistance > 0 Then
            Me(P_IS_CL_LEFT_STUB).Value = 0
        Else
            Me(P_IS_CL_LEFT_STUB).Value = 1
        End If

        'If there is no stubs next to the rafter or restraints end point is further then rafter the stub will be available
        If m_RightStubEndDistance < Me(P_CANTILEVER_RESTRAINT_OFFSET).Value + Rafter.getProfType.getGeometricalData(eProfCommonData.cdFlangeWidth) OrElse ActualRightStubEndDistance < 0 Then
            Me(P_IS_CL_RIGHT_STUB).Value = 0
        Else
            Me(P_IS_CL_RIGHT_STUB).Value = 1
        End If


        'default value
        If IsSetDefault AndAlso Me(P_IS_CL_LEFT_STUB).Value = 1 AndAlso Me(P_IS_CL_RIGHT_STUB).Value = 1 Then
            If m_LeftStubEndDistance < m_RightStubEndDistance Then
                Me(P_CANTILEVER_RESTRAINT_POSITION).Value = LEFT
            Else
                Me(P_CANTILEVER_RESTRAINT_POSITION).Value = RIGHT
            End If
        End If

        'If there is only one stub which is further thenrafter so there is no space for restraints can only select the other side.
        If Me(P_IS_CL_LEFT_STUB).Value = 0 Then
            Me(P_CANTILEVER_RESTRAINT_POSITION).Value = RIGHT
        End If
        If Me(P_IS_CL_RIGHT_STUB).Value = 0 Then
            Me(P_CANTILEVER_RESTRAINT_POSITION).Value = LEFT
        End If

        'This is for cantilever default offset
        If Me(P_CANTILEVER_RESTRAINT_POSITION).Value = LEFT Then
            m_CantileverStrutOffset = m_LeftStubEndDistance - Me(P_CANTILEVER_RESTRAINT_OFFSET).Value
            Me(P_SETTING_OUT_1).Value = 999999.0
            Me(P_SETTING_OUT_2).Value = m_CantileverStrutOffset
        Else
            m_CantileverStrutOffset = m_RightStubEndDistance - Me(P_CANTILEVER_RESTRAINT_OFFSET).Value
            Me(P_SETTING_OUT_1).Value = m_CantileverStrutOffset
            Me(P_SETTING_OUT_2).Value = 999999.0
        End If
        ' RoofBaySpan becomes the sum of the two setting-outs; the Left case in CreateMyObjects
        ' shifts the CS back by this amount.
        Me(P_ROOF_BAY_SPAN).Value = Me(P_SETTING_OUT_1).Value + Me(P_SETTING_OUT_2).Value

        ' These two writes make CreateMyObjects skip every roof-system branch, since None matches
        ' none, and use the Cantilever standard details.
        Me(P_ROOF_SYSTEM_TYPE).Value = "None"
        Me(P_ROOF_CONDITION).Value = "Cantilever"

    End Function

    ''' <summary>
    ''' Returns True when the accessories table has a row matching the profile name, section name
    ''' and manufacturer with 1 in the given existence column. A search result below zero means no
    ''' match.
    ''' </summary>
    Private Function ColdRolledMemberValidation(ByVal ColdRolledMember As StraightBeam, ByVal ExistColumn As Integer) As Boolean
        Dim rfprofType As IProfType
        rfprofType = ColdRolledMember.getProfType
        Dim className, SectionStandard, prName As String
        className = ""
        SectionStandard = ""
        rfprofType.getSectionClass(className, SectionStandard, prName)
        Dim SectionName As String
        SectionName = ColdRolledMember.getProfType.getSectionName
        Dim MembersTable As OdbcTable
        MembersTable = New OdbcTable
        MembersTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories")
        MembersTable.AddSearchCriteria(1, prName)
        MembersTable.AddSearchCriteria(2, SectionName)
        MembersTable.AddSearchCriteria(3, ManufacturerName)
        MembersTable.AddSearchCriteria(ExistColumn, 1)

        If MembersTable.Search < 0 Then
            ColdRolledMemberValidation = False
        Else
            ColdRolledMemberValidation = True
        End If

    End Function
    ''' <summary>
    ''' Resolves a standard name through column 0 of the sections table and returns column 1, or an
    ''' empty string when the search result is -1. GetTypeNameText runs the same search and returns
    ''' column 2, so callers use the two in pairs on the same name.
    ''' </summary>
    Private Function GetSectionName(ByVal StandardName As String) As String
        Dim SectionNameTable As OdbcTable = New OdbcTable
        SectionNameTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Sections")
        SectionNameTable.AddSearchCriteria(0, StandardName)

        If SectionNameTable.Search().ToString <> "-1" Then
            GetSectionName = CStr(SectionNameTable.GetAt(1))
        Else
            GetSectionName = ""
        End If
    End Function

    Private Function GetTypeNameText(ByVal StandardName As String) As String
        Dim TypeNameTextTable As OdbcTable = New OdbcTable
        TypeNameTextTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Sections")
        TypeNameTextTable.AddSearchCriteria(0, StandardName)

        If TypeNameTextTable.Search().ToString <> "-1" Then
            GetTypeNameText = CStr(TypeNameTextTable.GetAt(2))
        Else
            GetTypeNameText = ""
        End If
    End Function

    ''' <summary>
    ''' Reorders the members by their distance across the lowest member. The member whose
    ''' cross-section centre has the lowest z is the reference; each member's mid origin is taken
    ''' into the reference's mid CS, and the absolute local y is its sort key. Example: keys 1500,
    ''' 0, 3000 give the order 0, 1500, 3000.
    ''' </summary>
    Private Sub SortingPurlins(ByRef Members As AstObjectsArr)
        Dim SortedMembers(Members.Count - 1) As StraightBeam
        Dim Pos(Members.Count - 1) As Double
        Dim SuTransfMatrix As Matrix3d = New Matrix3d
        Dim Member As StraightBeam
        Dim LowestZ As Double = Double.MaxValue
        Dim ReferenceMember As StraightBeam
        Dim center As Point3d = New Point3d
        For Each Member In Members
            center = GeometryHelpers.CrossSectionCentre(Member)
            If center.z < LowestZ Then
                LowestZ = center.z
                ReferenceMember = Member
            End If
        Next Member

        ' Supermember center
        Dim supercenter As CS3d
        supercenter = New CS3d
        supercenter.Origin = GeometryHelpers.CrossSectionCentre(ReferenceMember)

        ' Transformation matrix
        SuTransfMatrix = ReferenceMember.getSysCSMid.Matrix3d

        ' Sort Purlins by their distance across the reference member

        Dim RealPos As Point3d = New Point3d

        Dim m, n As Integer

        For m = 0 To Members.Count - 1
            RealPos = Members.Item(m).getSysCSMid().Origin
            RealPos.TransformBy(SuTransfMatrix.Inverse)
            Pos(m) = Math.Abs(RealPos.y)
            SortedMembers(m) = Members.Item(m)
        Next

        ' An exchange sort in ascending order: the key values are swapped with add-and-subtract
        ' arithmetic, and the members are swapped alongside them.
        For m = 0 To Members.Count - 2
            For n = m + 1 To Members.Count - 1
                If Pos(m) > Pos(n) Then
                    Pos(m) = Pos(m) + Pos(n)
                    Pos(n) = Pos(m) - Pos(n)
                    Pos(m) = Pos(m) - Pos(n)
                    Dim Cache As StraightBeam
                    Cache = SortedMembers(m)
                    SortedMembers(m) = SortedMembers(n)
                    SortedMembers(n) = Cache
                End If
            Next
        Next

        ' Assigning a new array to the ByRef parameter hands the caller the sorted array; the
        ' original array object is not modified here.
        Members = ThisJoint.CreateObjectsArray()

        For m = 0 To SortedMembers.Length - 1
            Members.Add(SortedMembers(m))
        Next

    End Sub
    ''' <summary>
    ''' Tells whether two purlins face each other. The vector from the first purlin's origin to the
    ''' second's is projected onto the plane normal to the first purlin's axis. It must point along
    ''' the first purlin's Y axis while its reverse points along the second purlin's Y axis.
    ''' CreateMyObjects uses this to pair straddle purlins on shallow-pitch roofs.
    ''' </summary>
    Private Function CheckTwoPurlinFlangeOrient(ByVal Purlin1 As StraightBeam, ByVal Purlin2 As StraightBeam) As Boolean
        Dim Purlin1Cs As CS3d = New CS3dClass
        Purlin1Cs = Purlin1.getSysCSStart
        GeometryHelpers.SetMirrCS(Purlin1, Purlin1Cs)
        Dim Purlin2Cs As CS3d = New CS3dClass
        Purlin2Cs = Purlin2.getSysCSStart
        GeometryHelpers.SetMirrCS(Purlin2, Purlin2Cs)

        Dim Vcbottom As Vector3d = New Vector3d

        Dim Ptp As Point3d = New Point3dClass
        Ptp.setFrom(Purlin2Cs.Origin)
        Vcbottom = Ptp.Subtract(Purlin1Cs.Origin)

        Dim PnIntersection As plane = New planeClass
        PnIntersection.CreateFromPointAndNormal(Purlin1Cs.Origin, Purlin1Cs.XAxis)
        Vcbottom.Project(PnIntersection)
        Vcbottom.Normalize()
        Dim VcTop As Vector3d = New Vector3d

        VcTop.setFrom(Vcbottom)
        VcTop.Multiply(-1)

        ' Both checks are direction tests, so the result is True only when each purlin's Y axis
        ' points toward the other purlin.
        If Vcbottom.IsCodirectionalWith(Purlin1Cs.YAxis) AndAlso VcTop.IsCodirectionalWith(Purlin2Cs.YAxis) Then
            CheckTwoPurlinFlangeOrient = True
        Else
            CheckTwoPurlinFlangeOrient = False
        End If
    End Function

End Class
