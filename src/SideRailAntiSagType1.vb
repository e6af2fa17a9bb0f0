' Builds an anti-sag system for cold-rolled side rails spanning between two columns: struts
' between consecutive rails at set-out points along the bay, and optional diagonal braces at
' chosen rail levels with their cleats, plates, welds, bolts and holes. The constructor registers
' the joint properties. CreateMyObjects reads the inputs and several database tables into fields,
' builds a bay coordinate system and derives the setting-out distances. It then runs
' CreateDiagonalBrace twice per level, once to check and once to build, before creating struts
' through ColdRolledStrutTypeA. CreateDiagonalBrace works out brace end points and hands each
' brace to CreateBrace, which makes the member and the fixing its top-fix type names, calling
' CreateBraceCleat or CreateFourHoles where needed; the table-filled fields are the shared state
' these methods read, so they rely on CreateMyObjects having done its table reads first.
Imports ASBaseLibrary
Imports ASBaseLibrary.GeneralHelpers
Imports ASBaseLibrary.ConstructionHelpers
Imports ASBaseLibrary.FilerHelpers
Imports ASBaseLibrary.GeometryHelpers
Imports ASBaseLibrary.CreateASObjects
Imports ASBaseLibrary.Selection
Imports ASBaseLibrary.DatabaseHelpers
Imports ASBaseLibrary.RuleImportHelpers
Imports AstSTEELAUTOMATIONLib
Imports DSCODBCCOMLib
Imports DSCGEOMCOMLib
Imports System.Math
Imports System.Runtime.InteropServices
''' <summary>
''' The joint's input objects are two columns followed by one or more rails; the parts this class
''' creates are added to ResultObjects, and values worked out during creation are written back into
''' the joint properties so the dialog pages can show them.
''' </summary>
Public Class SideRailAntiSagType1
	Inherits AstRALNELIXRuleBase


	''' <summary>
	''' The string values, not the constant names, are the keys registered in the constructor and
	''' read back through Item, so a value must stay identical between its Add call and every
	''' lookup.
	''' </summary>
	Friend Const P_STRUT_SYSTEM_TYPE As String = "StrutSystemType"
	Friend Const P_STRUT_TYPE As String = "StrutType"
	Friend Const P_SETTINGOUT_1 As String = "SettingOut1"
	Friend Const P_SETTINGOUT_2 As String = "SettingOut2"
	Friend Const P_SETTINGOUT_3 As String = "SettingOut3"
	Friend Const P_SETTINGOUT_4 As String = "SettingOut4"
	Friend Const P_CLADDING_RESTRAINT As String = "CladdingType"
	Friend Const P_DIAGONAL_BRACE_RAIL_LEVELS As String = "DiagonalBraceRailLevels"
	Friend Const P_DB_TOP_FIXING_TYPE_LEFT As String = "TopFixingListTypeLeft"
	Friend Const P_DB_TOP_FIXING_TYPE_RIGHT As String = "TopFixingListTypeRight"
	Friend Const P_TOP_FIXING_LEFT As String = "TopFixingLeft"
	Friend Const P_TOP_FIXING_RIGHT As String = "TopFixingRight"
	Friend Const P_SETTINGOUT_X_LEFT As String = "SettingOutXLeft"
	Friend Const P_SETTINGOUT_X_RIGHT As String = "SettingOutXRight"
	Friend Const P_SETTINGOUT_Y_LEFT As String = "SettingOutYLeft"
	Friend Const P_SETTINGOUT_Y_RIGHT As String = "SettingOutYRight"
	Friend Const P_EQUAL_SETTINGOUT As String = "TopFixingEqualBothSides"
	Friend Const P_DDB_TOP_FIXING_OFFSET As String = "DDBFixingOffset"

	Friend Const P_FIXING_PLATE_PROJECTION As String = "PlateProjectionDBTF"
	Friend Const P_FIXING_PLATE_WIDTH As String = "PlateWidthDBTF"
	Friend Const P_FIXING_PLATE_THICKNESS As String = "PlateThicknessDBTF"
	Friend Const P_BRACKET_POSITION As String = "BracketPositionDBTF"
	Friend Const P_BRACKET_EDGE_DISTANCE As String = "BracketPositionDistanceDBTF"
	Friend Const P_MINIMUM_DB_ANGLE As String = "MinAngleOfDiagonalBrace"

	Friend Const P_STRUT_MATERIAL As String = "StrutMaterial"
	Friend Const P_STRUT_COATING As String = "StrutCoating"
	Friend Const P_STRUT_NAME As String = "StrutName"
	Friend Const P_STRUT_COMMODITY As String = "StrutCommodity"
	Friend Const P_STRUT_ROLE_NAME As String = "StrutModelRoleName"

	Friend Const P_DIAGONAL_BRACE_MATERIAL As String = "DiagonalBraceMaterial"
	Friend Const P_DIAGONAL_BRACE_COATING As String = "DiagonalBraceCoating"
	Friend Const P_DIAGONAL_BRACE_NAME As String = "DiagonalBraceName"
	Friend Const P_DIAGONAL_BRACE_COMMODITY As String = "DiagonalBraceCommodity"
	Friend Const P_DIAGONAL_BRACE_ROLE_NAME As String = "DiagonalBraceModelRoleName"

	Friend Const P_FIXING_BRACKET_MATERIAL As String = "FixingBracketMaterial"
	Friend Const P_FIXING_BRACKET_COATING As String = "FixingBracketCoating"
	Friend Const P_FIXING_BRACKET_NAME As String = "FixingBracketName"
	Friend Const P_FIXING_BRACKET_COMMODITY As String = "FixingBracketCommodity"
	Friend Const P_FIXING_BRACKET_ROLE_NAME As String = "FixingBracketModelRoleName"

	Friend Const P_STRUT_FIXING_MATERIAL As String = "StrutFixingMaterial"
	Friend Const P_STRUT_FIXING_COATING As String = "StrutFixingCoating"
	Friend Const P_STRUT_FIXING_NAME As String = "StrutFixingName"
	Friend Const P_STRUT_FIXING_COMMODITY As String = "StrutFixingCommodity"
	Friend Const P_STRUT_FIXING_ROLE_NAME As String = "StrutFixingModelRoleName"

	Friend Const P_STRUT_BOLTS_TYPE As String = "StrutBoltsType"
	Friend Const P_STRUT_BOLTS_GRADE As String = "StrutBoltsGrade"
	Friend Const P_STRUT_BOLTS_ASSEMBLY As String = "StrutBoltsAssembly"
	Friend Const P_STRUT_BOLTS_COATING As String = "StrutBoltsCoating"
	Friend Const P_STRUT_BOLTS_ROLE_NAME As String = "StrutBoltsModelRoleName"

	Friend Const P_DB_FIXING_BOLTS_TYPE As String = "DiagonalBraceFixingBoltsType"
	Friend Const P_DB_FIXING_BOLTS_GRADE As String = "DiagonalBraceFixingBoltsGrade"
	Friend Const P_DB_FIXING_BOLTS_ASSEMBLY As String = "DiagonalBraceFixingBoltsAssembly"
	Friend Const P_DB_FIXING_BOLTS_COATING As String = "DiagonalBraceFixingBoltsCoating"
	Friend Const P_DB_FIXING_BOLTS_ROLE_NAME As String = "DiagonalBraceFixingBoltsModelRoleName"

	Friend Const P_FP_UPPER_WELD_TYPE As String = "UpperWeldTypeDBTFP"
	Friend Const P_FP_UPPER_WELD_SURFACE_SHAPE As String = "UpperWeldSurfaceShapeDBTFP"
	Friend Const P_FP_UPPER_WELD_PREPARATION As String = "UpperWeldPreparationDBTFP"
	Friend Const P_FP_UPPER_WELD_THICKNESS As String = "UpperWeldSizeDBTFP"
	Friend Const P_FP_LOWER_WELD_TYPE As String = "LowerWeldTypeDBTFP"
	Friend Const P_FP_LOWER_WELD_SURFACE_SHAPE As String = "LowerWeldSurfaceShapeDBTFP"
	Friend Const P_FP_LOWER_WELD_PREPARATION As String = "LowerWeldPreparationDBTFP"
	Friend Const P_FP_LOWER_WELD_THICKNESS As String = "LowerWeldSizeDBTFP"
	Friend Const P_FP_LOWER_WELD_DISTANCE As String = "LowerWeldDistanceFromUpperDBTFP"
	Friend Const P_FP_WELD_LOCATION As String = "WeldLocationDBTFP"
	Friend Const P_FP_WELD_SINGLE_LENGHT As String = "WeldSingleLengthDBTFP"
	Friend Const P_FP_WELD_CONTINUOUS As String = "WeldContinuousDBTFP"
	Friend Const P_FP_WELD_TEXT As String = "WeldTextDBTFP"

	Friend Const P_UPPER_WELD_TYPE As String = "UpperWeldTypeStrut"
	Friend Const P_UPPER_WELD_SURFACE_SHAPE As String = "UpperWeldSurfaceShapeStrut"
	Friend Const P_UPPER_WELD_PREPARATION As String = "UpperWeldPreparationStrut"
	Friend Const P_UPPER_WELD_THICKNESS As String = "UpperWeldSizeStrut"
	Friend Const P_LOWER_WELD_TYPE As String = "LowerWeldTypeStrut"
	Friend Const P_LOWER_WELD_SURFACE_SHAPE As String = "LowerWeldSurfaceShapeStrut"
	Friend Const P_LOWER_WELD_PREPARATION As String = "LowerWeldPreparationStrut"
	Friend Const P_LOWER_WELD_THICKNESS As String = "LowerWeldSizeStrut"
	Friend Const P_LOWER_WELD_DISTANCE As String = "LowerWeldDistanceFromUpperStrut"
	Friend Const P_WELD_LOCATION As String = "WeldLocationStrut"
	Friend Const P_WELD_SINGLE_LENGHT As String = "WeldSingleLengthStrut"
	Friend Const P_WELD_CONTINUOUS As String = "WeldContinuousStrut"
	Friend Const P_WELD_TEXT As String = "WeldTextStrut"

	Friend Const P_DIAGONAL_BRACE_PREFIX As String = "DiagonalBracePrefix"
	Friend Const P_VERTICAL_STRUT_PREFIX As String = "VerticalStrutPrefix"
	Friend Const P_RESTRAINT_STRUT_PREFIX As String = "RestraintStrutPrefix"
	Friend Const P_FIXING_BRACKET_PREFIX As String = "FixingBracketPrefix"

	Friend Const P_SIDE_RAIL_BAY_SPAN As String = "SideRailBaySpan"
	Friend Const P_NUMBER_OF_RAILS = "NumberOfRails"

	Friend Const P_FIRST_COLUMN = "FirstCol"
	Friend Const P_SECOND_COLUMN = "SecondCol"
	Friend Const P_RAIL = "Rail"
	Friend Const P_TYPE = "Type"
	Friend Const P_NUMBER_OF_ROWS = "NumberOfRows"

	''' <summary>
	''' The strut loop in CreateMyObjects visits rows 0 to NO_OF_ROWS - 1; a strut at row r also
	''' reads m_SettingOut(r + 1), so with three rows the highest index read is 3, the last slot of
	''' m_SettingOut.
	''' </summary>
	Private Const NO_OF_ROWS As Integer = 3
	Private m_SupportTableName As String


	''' <summary>
	''' Resource number for the dialog caption: it is turned into text with
	''' DatabaseUtilities.GetUPSString for message box titles and cast to Integer for the dialog
	''' title and the application prompt.
	''' </summary>
	Private m_JointDialogCaption As Long

	Protected Property JointDialogCaption() As Long
		Get
			JointDialogCaption = m_JointDialogCaption
		End Get
		Set(ByVal Value As Long)
			m_JointDialogCaption = Value
		End Set
	End Property

	''' <summary>
	''' Kept as fields rather than locals because CreateDiagonalBrace, CreateBrace and
	''' CreateBraceCleat read m_LevelCount to index the brace arrays and to build role names; the
	''' loops in CreateMyObjects therefore use For Me.m_LevelCount.
	''' </summary>
	Private m_LevelCount As Short = 0
	Private m_RowCount As Short = 0

	''' <summary>
	''' One flag per rail, indexed by level, where level n is the gap between rail n and rail n + 1;
	''' the last index exists but no level loop sets it.
	''' </summary>
	Private m_IsDiagonalBrace() As Boolean
	''' <summary>
	''' Indexed by level and brace slot: slot 0 holds the left brace result, and higher slots,
	''' numbered by SecondSupportsCount in CreateDiagonalBrace, hold the double-brace and
	''' right-brace results.
	''' </summary>
	Private m_IsSingleDiagonalBrace(,) As Boolean
	Private m_NumberOfSideRails As Short

	''' <summary>
	''' Positive setting-out distances packed to the front in their original order, so index k is
	''' the distance from the previous strut (from the column line for k = 0) to strut k.
	''' </summary>
	Private m_SettingOut(3) As Single
	''' <summary>
	''' Top-fixing set-outs for the left and right brace ends, X along the bay and Y measured
	''' downward from the top rail; CreateDiagonalBrace overwrites them per level with cleat values
	''' or computed values.
	''' </summary>
	Private m_SettingOutXLeft As Single
	Private m_SettingOutYLeft As Single
	Private m_SettingOutXRight As Single
	Private m_SettingOutYRight As Single
	''' <summary>
	''' Set-out used whenever a brace end is or falls back to a rail cleat, read from the
	''' diagonal-brace table instead of the user properties.
	''' </summary>
	Private m_SettingOutXCleat As Single
	Private m_SettingOutYCleat As Single
	Private m_SideRailHeight As Double
	Private m_SideRailThickness As Double
	''' <summary>
	''' Gauge values read from the rail's row of the members table; their sum offsets the brace
	''' start from the bay origin, and gauge 2 also spaces strut holes and bolts.
	''' </summary>
	Private m_SideRailGuageLines As Short
	Private m_SideRailGuageLine1 As Double
	Private m_SideRailGuageLine2 As Double
	''' <summary>
	''' Span limits that pick the strut layout for the "Standard" system: spans up to 6100 get one
	''' strut at mid span, spans up to 9000 get two at the third points.
	''' </summary>
	Private m_MidSpanLimit As Double
	Private m_ThirdSpanLimit As Double
	Private m_QuarterSpanLimit As Double

	''' <summary>
	''' Section type text and section names for the single brace, the double brace and the brace
	''' cleat; CreateMyObjects first stores sections-table keys here and then replaces them with the
	''' names found under those keys.
	''' </summary>
	Private m_DiagonalBraceTypeNameText As String
	Private m_DiagonalBraceSectionName As String
	Private m_DoubleDiagonalBraceSectionName As String
	Private m_DiagonalBraceCleatTypeNameText As String
	Private m_DiagonalBraceCleatSectionName As String

	''' <summary>
	''' Rebuilt for every brace and every cleat with names that include the level and row, so each
	''' created member gets its own role.
	''' </summary>
	Private m_DiagonalBraceRole As Role
	Private m_FixingBracketsRole As Role

	''' <summary>
	''' Bolt role shared by all brace fixing bolts of one CreateMyObjects run; it is built once
	''' before the brace loops.
	''' </summary>
	Private m_DiagonalBraceBoltsRole As Role

	''' <summary>
	''' Strut hole data from the struts table: hole shape ("Square" selects rectangular holes),
	''' number of holes across the rail, pitch along the rail and bolt diameter.
	''' </summary>
	Private m_StrutRailHoleType As String
	Private m_StrutNumHoleOnRail_Y As Short
	Private m_StrutHolesPitchAlong As Double
	Private m_StrutBoltsDiameter As Single
	''' <summary>
	''' Brace offsets, shortening lengths and cleat bolt diameter from the diagonal-brace table;
	''' CreateBrace replaces m_DiagonalBraceOffset_Z_RailCleat with m_FBOffsetfromRefHoles for
	''' rail-cleat ends.
	''' </summary>
	Private m_DiagonalBraceOffset_Z As Single
	Private m_DiagonalBraceOffset_Z_RailCleat As Single
	Private m_DiagonalBraceShorternStart As Single
	Private m_DiagonalBraceShorternEnd As Single
	Private m_DiagonalBraceCleatBoltDia As Single

	''' <summary>
	''' Member standard name and DBFB standard number, which together key the brace and
	''' fixing-bracket row as "SR_RC_DBFB_&lt;standard&gt;_&lt;number&gt;".
	''' </summary>
	Private m_MemberStandards As String
	Private m_DBFBStds As Integer

	''' <summary>
	''' Defaults in force until CreateMyObjects reads the brace and fixing-bracket row; in
	''' CreateBrace an orientation value of 1 picks one cleat mirroring and brace roll, and any
	''' other value picks the opposite.
	''' </summary>
	Private m_FBOffsetFromRail As Double = 0.0
	Private m_FBRefHoles As Integer = 1
	Private m_FBOffsetfromRefHoles As Double = 0.0
	Private m_FBOrientationWithColumn As Integer = 1
	Private m_DBOffsetFromFB As Double = 0.0
	Private m_DBOrientationWithColumn As Integer = -1
	''' <summary>
	''' Thickness subtracted from the table's fixing-bracket offset right after it is read.
	''' </summary>
	Private m_RailCleatThk As Double = 4.0


	''' <summary>
	''' Reset at the start of each CreateMyObjects run and set only for non-restrained cladding with
	''' "RS" struts, a non-empty level list and two or four setting-outs; when set,
	''' CreateDiagonalBrace adds extra bolts and holes in the bottom rail.
	''' </summary>
	Private m_4HolesMayReqd As Boolean = False


	''' <summary>
	''' Registers the joint properties with their defaults, persistence, validation and UI flags; an
	''' exception is shown in a message box and not rethrown, so construction carries on with
	''' whatever was added before the failure.
	''' </summary>
	Sub New()
		MyBase.New()

		Try

			Version = 1
			m_SupportTableName = "UK_SPT_ColdRolledAccessories"
			' Properties added as NotPersistent carry fixed defaults for materials, coatings,
			' bolts, welds and prefixes; Persistent ones hold the user's choices and the values
			' CreateMyObjects writes back, such as the bay span, rail and row counts and section
			' keys.
			With JointProperties
				.Add(P_STRUT_SYSTEM_TYPE, _
				 "Standard", _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
				 Nothing, _
				 True, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				' Only a default: CreateMyObjects overwrites all four setting-outs from the bay
				' span for every strut system except "UserDefined", where only the fourth is
				' computed.
				.Add(P_SETTINGOUT_1, _
				 1000.0, _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
				 New NonNegativeValidation, _
				 True, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_SETTINGOUT_2, _
				 0.0, _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
				 New NonNegativeValidation, _
				 True, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_SETTINGOUT_3, _
				 0.0, _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
				 New NonNegativeValidation, _
				 True, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				' Has no validation because for "UserDefined" it is computed as span minus the
				' other three and can come out negative; span 6000 with 3000, 3000 and 1000 gives
				' -1000, which the positive-only packing in CreateMyObjects then drops.
				.Add(P_SETTINGOUT_4, _
				 0.0, _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
				 Nothing, _
				 False)
				.Add(P_CLADDING_RESTRAINT, _
				 "Restrained", _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
				 Nothing, _
				 True, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_STRUT_TYPE, _
				 "", _
				 ePersistency.Persistent, _
				 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
				 Nothing, _
				 False)
				' Comma-separated list of 1-based rail levels that get diagonal braces; after
				' creation it is rewritten from the levels whose flag is still set.
				.Add(P_DIAGONAL_BRACE_RAIL_LEVELS, _
					 "1", _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 Nothing, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				' Written by CreateDiagonalBrace: 2 when the column's Z axis is parallel to the
				' bottom rail's X axis, otherwise 1; the value limits which top-fixing names
				' survive.
				.Add(P_DB_TOP_FIXING_TYPE_LEFT, _
					1, _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					False)
				.Add(P_DB_TOP_FIXING_TYPE_RIGHT, _
					1, _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					False)
				' Top-fixing names compared in CreateDiagonalBrace and CreateBrace are
				' "RailCleat", "RigidFix", "RigidFixPlate" and "RigidFixCleat";
				' CreateDiagonalBrace may overwrite the user's choice to fit the column
				' orientation or the 400 distance limit.
				.Add(P_TOP_FIXING_LEFT, _
					"RailCleat", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_TOP_FIXING_RIGHT, _
					"RailCleat", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_SETTINGOUT_X_LEFT, _
					  35.0, _
					  ePersistency.Persistent, _
					  UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					  New NonNegativeValidation, _
					  True, _
					  UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_SETTINGOUT_X_RIGHT, _
					 35.0, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 New NonNegativeValidation, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_SETTINGOUT_Y_LEFT, _
					 100.0, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 New NonNegativeValidation, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_SETTINGOUT_Y_RIGHT, _
					 100.0, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 New NonNegativeValidation, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				' A value of 1 makes the right set-outs copy the left ones in CreateMyObjects,
				' and, when both fixing types match, makes the right top fixing copy the left one
				' in CreateDiagonalBrace.
				.Add(P_EQUAL_SETTINGOUT, _
					 1, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 Nothing, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				' Used twice: half of it shifts strut positions for non-restrained "RS" struts,
				' and it replaces the hole pitch for "RS" double braces.
				.Add(P_DDB_TOP_FIXING_OFFSET, _
					 100.0, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 New NonNegativeValidation, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)

				.Add(P_FIXING_PLATE_PROJECTION, _
					 10.0, _
					 ePersistency.Persistent, _
					  UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					  Nothing, _
					  True, _
					  UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_FIXING_PLATE_WIDTH, _
					 70.0, _
					 ePersistency.Persistent, _
					  UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					  Nothing, _
					  True, _
					  UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_FIXING_PLATE_THICKNESS, _
					 10.0, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 Nothing, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_BRACKET_POSITION, _
					"BracketFlush", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_BRACKET_EDGE_DISTANCE, _
					 25.0, _
					 ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 Nothing, _
					 True, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				' In degrees; CreateBrace treats a brace as too shallow when its angle to the bay
				' Y axis exceeds 90 minus this value, which is 60 for the default of 30.
				.Add(P_MINIMUM_DB_ANGLE, _
					 30, _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)

				.Add(P_STRUT_MATERIAL, _
					 "ColdRolled", _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_STRUT_COATING, _
					"Zink", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_NAME, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_COMMODITY, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_ROLE_NAME, _
					"Cold_Rolled_Strut", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True)

				.Add(P_DIAGONAL_BRACE_MATERIAL, _
					 "ColdRolled", _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_DIAGONAL_BRACE_COATING, _
					"Zink", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DIAGONAL_BRACE_NAME, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DIAGONAL_BRACE_COMMODITY, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DIAGONAL_BRACE_ROLE_NAME, _
					"Cold_Rolled_Diag_Tie", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True)

				.Add(P_FIXING_BRACKET_MATERIAL, _
					 "ColdRolled", _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_FIXING_BRACKET_COATING, _
					"Zink", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FIXING_BRACKET_NAME, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FIXING_BRACKET_COMMODITY, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FIXING_BRACKET_ROLE_NAME, _
					"Cold_Rolled_Acc", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True)

				.Add(P_STRUT_FIXING_MATERIAL, _
					"ColdRolled", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_FIXING_COATING, _
					"Zink", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_FIXING_NAME, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_FIXING_COMMODITY, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_FIXING_ROLE_NAME, _
					"Cold_Rolled_Acc", _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True)

				.Add(P_DB_FIXING_BOLTS_TYPE, _
					"SET", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DB_FIXING_BOLTS_GRADE, _
					"4.6", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DB_FIXING_BOLTS_ASSEMBLY, _
					"Standard", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DB_FIXING_BOLTS_COATING, _
					"BZP", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DB_FIXING_BOLTS_ROLE_NAME, _
					"Bolt", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)

				.Add(P_STRUT_BOLTS_TYPE, _
					 "SET", _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_STRUT_BOLTS_GRADE, _
					"8.8", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_BOLTS_ASSEMBLY, _
					"Standard", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_BOLTS_COATING, _
					"BZP", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_STRUT_BOLTS_ROLE_NAME, _
					"Bolt", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_UPPER_WELD_TYPE, _
					 9, _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_FP_UPPER_WELD_SURFACE_SHAPE, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_UPPER_WELD_PREPARATION, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_UPPER_WELD_THICKNESS, _
					6.0, _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					Nothing, _
					True, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)
				.Add(P_FP_LOWER_WELD_TYPE, _
					 9, _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_FP_LOWER_WELD_SURFACE_SHAPE, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_LOWER_WELD_PREPARATION, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_LOWER_WELD_THICKNESS, _
					6.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_LOWER_WELD_DISTANCE, _
					10.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_WELD_LOCATION, _
					"Shop", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_WELD_SINGLE_LENGHT, _
					0.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_WELD_CONTINUOUS, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_FP_WELD_TEXT, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_UPPER_WELD_TYPE, _
					9, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_UPPER_WELD_SURFACE_SHAPE, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_UPPER_WELD_PREPARATION, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_UPPER_WELD_THICKNESS, _
					6.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_LOWER_WELD_TYPE, _
					 9, _
					 ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_LOWER_WELD_SURFACE_SHAPE, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_LOWER_WELD_PREPARATION, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_LOWER_WELD_THICKNESS, _
					6.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_LOWER_WELD_DISTANCE, _
					10.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_WELD_LOCATION, _
					"Shop", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_WELD_SINGLE_LENGHT, _
					0.0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_WELD_CONTINUOUS, _
					0, _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_WELD_TEXT, _
					"", _
					ePersistency.NotPersistent, _
					UserInterfaceOptions.DefaultVisible, _
					Nothing, _
					True)
				.Add(P_DIAGONAL_BRACE_PREFIX, _
					 "DB", ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)

				.Add(P_VERTICAL_STRUT_PREFIX, _
					 "VS", ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_RESTRAINT_STRUT_PREFIX, _
					 "RS", ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				.Add(P_FIXING_BRACKET_PREFIX, _
					 "FB", ePersistency.NotPersistent, _
					 UserInterfaceOptions.DefaultVisible, _
					 Nothing, _
					 True)
				' Read-only output that CreateMyObjects fills with the distance between the two
				' columns measured along the rail.
				.Add(P_SIDE_RAIL_BAY_SPAN, _
					0.0, _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					Nothing)
				.Add(P_NUMBER_OF_RAILS, _
					1, _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					Nothing)
				.Add(P_NUMBER_OF_ROWS, _
					 1, _
					ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					Nothing)

				' Profile keys of the inputs, recorded so template matching can compare the
				' section class of the columns and the section type of the rail.
				.Add(P_FIRST_COLUMN, _
					 "", ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					 Nothing, , _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 eTemplateMatching.eSectionClass)
				.Add(P_SECOND_COLUMN, _
					"", ePersistency.Persistent, _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					 Nothing, , _
					 UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					 eTemplateMatching.eSectionClass)
				.Add(P_RAIL, _
					"", ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					Nothing, , _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite, _
					eTemplateMatching.eSectionType)
				.Add(P_TYPE, _
					"", ePersistency.Persistent, _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadOnly, _
					Nothing, , _
					UserInterfaceOptions.DefaultVisible Or UserInterfaceOptions.ReadWrite)


			End With

		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try


	End Sub


	'////////////////////////////////////////////////////////
	' MAKE OBJECTS
	'////////////////////////////////////////////////////////
	Public Overrides Sub CreateMyObjects()

		' Fetched before the Try so the COMException handler at the end can display it. Inputs 0
		' and 1 are the columns and every later input is a rail; rails keep input order, and level
		' n is the gap between list entries n and n + 1.
		Dim UPSString As String = DatabaseUtilities.GetUPSString(JointDialogCaption)

		Try

			Dim pColumnA As StraightBeam = CType(ThisJoint.InputObjects(0), StraightBeam)
			Dim pColumnB As StraightBeam = CType(ThisJoint.InputObjects(1), StraightBeam)
			Dim pRailsList As AstObjectsArr = ThisJoint.CreateObjectsArray
			' The first rail alone defines the bay coordinate system and the recorded rail section
			' key.
			Dim pRail As StraightBeam = CType(ThisJoint.InputObjects(2), StraightBeam)
			Dim numberOfRailsAndColumns As Short

			Me.Item(P_FIRST_COLUMN).Value = pColumnA.getProfType.getKey
			Me.Item(P_SECOND_COLUMN).Value = pColumnB.getProfType.getKey
			Me.Item(P_RAIL).Value = pRail.getProfType.getKey
			Me.Item(P_TYPE).Value = "Type1"

			' Highest input index: with five inputs it is 4, so the loop adds inputs 2, 3 and 4
			' and the rail count is 3.
			numberOfRailsAndColumns = CType(ThisJoint.InputObjects.Count - 1, Short)

			For i As Short = 2 To numberOfRailsAndColumns
				pRailsList.Add(ThisJoint.InputObjects(i))
			Next i

			m_NumberOfSideRails = CType(pRailsList.Count, Short)

			Me.Item(P_NUMBER_OF_RAILS).Value = pRailsList.Count 'Number of side rails

			Dim pColdRolledMembersTable As New OdbcTable
			Dim pColdRolledMembersStdsTable As New OdbcTable


			' SideRailsValidation receives this table with column 10 as the member-exists column;
			' a COMException from it is rethrown after the GUI string lookup.
			pColdRolledMembersTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories")
			Try
				SideRailsValidation(pRailsList, pColdRolledMembersTable, ManufacturerName, 10)
			Catch ex As COMException
				DatabaseUtilities.GetGUIString(83564)
				Throw ex
			End Try


			' No key or search is set on this table here, so these GetAt reads take the row left
			' current by SideRailsValidation; columns 13 and 16 give the member standard and the
			' DBFB standard number.
			Dim memberStandard As String = pColdRolledMembersTable.GetAt(13)
			m_MemberStandards = pColdRolledMembersTable.GetAt(13)
			m_DBFBStds = pColdRolledMembersTable.GetAt(16)

			Dim pDBFBTable As OdbcTable = New OdbcTable
			pDBFBTable.SetCurrent("AstorRules.UK_SPT_CR_Acc_DBandFB_SR")
			' Str puts a leading space before a positive number and Trim removes it, so standard
			' "X" with number 2 gives the key "SR_RC_DBFB_X_2".
			pDBFBTable.SetCurrentKey("SR_RC_DBFB_" + m_MemberStandards + "_" + Trim(Str(m_DBFBStds)))

			m_FBOffsetFromRail = pDBFBTable.GetAt(1)
			' With a table offset of 10 and the 4.0 cleat thickness, the fixing-bracket offset
			' becomes 6.
			m_FBOffsetFromRail -= m_RailCleatThk

			m_FBRefHoles = pDBFBTable.GetAt(2)
			m_FBOffsetfromRefHoles = pDBFBTable.GetAt(3)
			m_FBOrientationWithColumn = pDBFBTable.GetAt(4)
			m_DBOffsetFromFB = pDBFBTable.GetAt(5)
			m_DBOrientationWithColumn = pDBFBTable.GetAt(6)


			' The search combines the member standard, the "SideRail" member kind and the cladding
			' restraint; no match raises a COMException with a GUI message, which the handler at
			' the end displays and rethrows.
			pColdRolledMembersStdsTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Stds")
			pColdRolledMembersStdsTable.AddSearchCriteria(1, memberStandard)
			pColdRolledMembersStdsTable.AddSearchCriteria(2, "SideRail")
			pColdRolledMembersStdsTable.AddSearchCriteria(3, Item(P_CLADDING_RESTRAINT).Value)

			If pColdRolledMembersStdsTable.Search < 0 Then
				Throw New COMException(DatabaseUtilities.GetGUIString(83560))
			End If

			' Column 9 of the matched standards row sets the strut type text that later code
			' compares with "RS" and "VS".
			Item(P_STRUT_TYPE).Value = pColdRolledMembersStdsTable.GetAt(9)

			Dim strutKey As String
			' The strut key joins the standards row's column 5 with the member row's column 14 for
			' restrained cladding or column 15 for non-restrained cladding.
			If Me.Item(P_CLADDING_RESTRAINT).Value = "Restrained" Then
				strutKey = CStr(pColdRolledMembersStdsTable.GetAt(5) & "_" & pColdRolledMembersTable.GetAt(14))
			ElseIf Me.Item(P_CLADDING_RESTRAINT).Value = "NonRestrained" Then
				strutKey = CStr(pColdRolledMembersStdsTable.GetAt(5) & "_" & pColdRolledMembersTable.GetAt(15))
			End If

			Dim pAccessoriesStrutsTable As New OdbcTable
			pAccessoriesStrutsTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Struts")
			pAccessoriesStrutsTable.SetCurrentKey(strutKey)

			'Get the side rail section data from the table
			m_SideRailHeight = pColdRolledMembersTable.GetAt(4)
			m_SideRailThickness = pColdRolledMembersTable.GetAt(5)
			m_SideRailGuageLines = pColdRolledMembersTable.GetAt(6)
			m_SideRailGuageLine1 = pColdRolledMembersTable.GetAt(7)
			m_SideRailGuageLine2 = pColdRolledMembersTable.GetAt(8)


			'The limit of distance between vertical members for mid span system
			m_MidSpanLimit = 6100
			'The limit of distance between vertical members for 3rd span system
			m_ThirdSpanLimit = 9000
			m_QuarterSpanLimit = 0.0

			m_StrutRailHoleType = pAccessoriesStrutsTable.GetAt(6)
			m_StrutNumHoleOnRail_Y = CType(pAccessoriesStrutsTable.GetAt(8), Short)
			m_StrutHolesPitchAlong = pAccessoriesStrutsTable.GetAt(9)
			m_StrutBoltsDiameter = pAccessoriesStrutsTable.GetAt(20)

			'Read strut properties from the table
			Call ColdRolledStrutTypeA.Initialise(Me)
			ColdRolledStrutTypeA.ReadValuesFromTable(pAccessoriesStrutsTable)
			ColdRolledStrutTypeA.MemberThickness = m_SideRailThickness
			ColdRolledStrutTypeA.MemberGuageLine1 = m_SideRailGuageLine1
			ColdRolledStrutTypeA.MemberGuageLine2 = m_SideRailGuageLine2
			ColdRolledStrutTypeA.NumberOfMembers = m_NumberOfSideRails


			'Strut Bolts for side rails
			Dim boltsRole As Role = ConstructRole(Me.Item(P_STRUT_BOLTS_ROLE_NAME).Value & "#1", eClassType.BoltRole)
			Call Common.EnableBoltAttributes(boltsRole)
			ColdRolledStrutTypeA.Role_Bolts = boltsRole
			ColdRolledStrutTypeA.Role_Weld = ConstructRole("Weld#1", eClassType.WeldRole, True)

			'Get the other data from the tables
			Dim pDiagonalBraceTable As New OdbcTable
			pDiagonalBraceTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_DiagBrace")

			' The brace row is keyed by "DB_Side_" plus the member standard; columns 1, 11 and 2
			' hold sections-table keys for the single brace, the double brace and the cleat.
			pDiagonalBraceTable.SetCurrentKey("DB_Side_" & memberStandard)
			m_DiagonalBraceSectionName = pDiagonalBraceTable.GetAt(1)
			m_DoubleDiagonalBraceSectionName = pDiagonalBraceTable.GetAt(11)
			m_DiagonalBraceCleatSectionName = pDiagonalBraceTable.GetAt(2)

			Dim pAstSectionsTable As New OdbcTable
			pAstSectionsTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Sections")

			' Each key is looked up in the sections table and then replaced by that row's column
			' 1, so after these lines the three fields hold section names, not keys; the type text
			' comes from column 2.
			pAstSectionsTable.SetCurrentKey(m_DiagonalBraceSectionName)
			m_DiagonalBraceTypeNameText = pAstSectionsTable.GetAt(2)
			m_DiagonalBraceSectionName = pAstSectionsTable.GetAt(1)
			pAstSectionsTable.SetCurrentKey(m_DoubleDiagonalBraceSectionName)
			m_DoubleDiagonalBraceSectionName = pAstSectionsTable.GetAt(1)

			pAstSectionsTable.SetCurrentKey(m_DiagonalBraceCleatSectionName)
			m_DiagonalBraceCleatTypeNameText = pAstSectionsTable.GetAt(2)
			m_DiagonalBraceCleatSectionName = pAstSectionsTable.GetAt(1)

			m_DiagonalBraceOffset_Z = pDiagonalBraceTable.GetAt(3)

			m_DiagonalBraceOffset_Z_RailCleat = pDiagonalBraceTable.GetAt(12)
			m_DiagonalBraceShorternStart = pDiagonalBraceTable.GetAt(4)
			m_DiagonalBraceShorternEnd = pDiagonalBraceTable.GetAt(5)
			m_DiagonalBraceCleatBoltDia = pDiagonalBraceTable.GetAt(10)


			' When both sides must match, the right set-out properties are overwritten with the
			' left ones before the four values are copied into fields.
			If Me.Item(P_EQUAL_SETTINGOUT).Value = 1 Then
				Me.Item(P_SETTINGOUT_X_RIGHT).Value = Me.Item(P_SETTINGOUT_X_LEFT).Value
				Me.Item(P_SETTINGOUT_Y_RIGHT).Value = Me.Item(P_SETTINGOUT_Y_LEFT).Value
			End If

			m_SettingOutXLeft = Me.Item(P_SETTINGOUT_X_LEFT).Value
			m_SettingOutXRight = Me.Item(P_SETTINGOUT_X_RIGHT).Value
			m_SettingOutYLeft = Me.Item(P_SETTINGOUT_Y_LEFT).Value
			m_SettingOutYRight = Me.Item(P_SETTINGOUT_Y_RIGHT).Value

			' Cleat set-outs come from the brace table, not from user properties.
			m_SettingOutXCleat = pDiagonalBraceTable.GetAt(6)
			m_SettingOutYCleat = pDiagonalBraceTable.GetAt(7)


			Dim pCS As New CS3d
			Dim pProjectionLocalYAxis As New Vector3d
			' The bay coordinate system is built from the first rail's start system after
			' SetMirrCS: Z across the rail, X along it, Y completing the frame.
			Dim pRAILCS As CS3d = pRail.getSysCSStart

			SetMirrCS(pRail, pRAILCS)

			' The bay Z axis starts as the rail's Z axis.
			pProjectionLocalYAxis.setFrom(pRAILCS.ZAxis)

			Dim cog As New Point3d
			Dim start As Point3d = CrossSectionCentre(CType(pColumnA, Beam), eBeamEnd.START_)

			cog.setFrom(start)

			' Column A's start centre in rail coordinates; a positive z means the column lies on
			' the rail's +Z side, so the axis is reversed to point away from it.
			cog.TransformBy(pRAILCS.Matrix3d.Inverse)
			If cog.z > 0 Then
				pProjectionLocalYAxis.Multiply(-1)
			End If

			pProjectionLocalYAxis.Normalize()

			Dim pProjectionLocalXAxis As New Vector3d
			pProjectionLocalXAxis.setFrom(pRAILCS.XAxis)
			pProjectionLocalXAxis.Normalize()

			' Y is Z cross X, which completes a right-handed frame with X along the rail.
			Dim normalProjectionCS As New Vector3d
			normalProjectionCS.setFrom(pProjectionLocalYAxis.CrossProduct(pProjectionLocalXAxis))
			pProjectionLocalXAxis.Normalize()

			pCS.XAxis = pProjectionLocalXAxis
			pCS.YAxis = normalProjectionCS
			pCS.ZAxis = pProjectionLocalYAxis

			' Half a turn about Z flips X and Y together, so Y ends with a non-negative global Z
			' component and the frame stays right-handed.
			If normalProjectionCS.z < 0 Then
				pCS.RotateCSAroundZ(PI)
			End If

			' IndexOf("CW") >= 0 holds when "CW" appears anywhere in the standard name.
			If (pCS.YAxis.IsCodirectionalWith(pRAILCS.YAxis) = False And m_MemberStandards.IndexOf("CW") >= 0) Then
				' Overrides the table-based bracket offset read above with minus the cleat
				' thickness for these standards when the bay Y axis is not codirectional with the
				' rail's Y axis.
				m_FBOffsetFromRail = -m_RailCleatThk
			End If

			Dim oProjectionOrigin As New Point3d


			' The rail's start centre is moved along the rail into the plane through column A's
			' start, giving an origin on column A's line at rail level.
			Dim pLocalZPrjOrigin As Point3d = CrossSectionCentre(pRail, eBeamEnd.START_)

			Dim pNewProjPlane As New plane
			pNewProjPlane.CreateFromPointAndNormal(start, pProjectionLocalXAxis)
			pLocalZPrjOrigin.orthoProject(pNewProjPlane)

			oProjectionOrigin.setFrom(pLocalZPrjOrigin)

			pCS.Origin = oProjectionOrigin

			Dim pFarEnd As Point3d = CrossSectionCentre(pColumnB, eBeamEnd.START_)

			cog.setFrom(pFarEnd)

			' Column B's start in bay coordinates; a negative x means B lies behind the origin, so
			' the origin moves to B's plane and the column variables swap, keeping pColumnA at the
			' origin and X pointing toward pColumnB.
			cog.TransformBy(pCS.Matrix3d.Inverse)

			'Find which of the columns is at the far end
			If cog.x < 0 Then
				pNewProjPlane.CreateFromPointAndNormal(pFarEnd, pProjectionLocalXAxis)
				pLocalZPrjOrigin.orthoProject(pNewProjPlane)

				oProjectionOrigin.setFrom(pLocalZPrjOrigin)

				pCS.Origin = oProjectionOrigin


				pColumnB = CType(ThisJoint.InputObjects(0), StraightBeam)
				pColumnA = CType(ThisJoint.InputObjects(1), StraightBeam)
			End If

			'translate to web centre line
			Dim WebCentreVector As New Vector3d 'translate cs to web centre line
			' Half the rail section width is applied against bay Z, so a 60-wide section moves the
			' origin 30 along -Z.
			WebCentreVector.setFrom(pCS.ZAxis)
			WebCentreVector.Multiply(pRail.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_WIDTH) * -0.5)
			oProjectionOrigin.Add(WebCentreVector)
			pCS.Origin = oProjectionOrigin
			pNewProjPlane.CreateFromPointAndNormal(start, pProjectionLocalXAxis)

			'Calculation of columns spacing
			Dim EndAtProjLocalY As New Point3d
			EndAtProjLocalY.setFrom(pFarEnd)

			EndAtProjLocalY.orthoProject(pNewProjPlane)

			' Projecting the far column centre onto the plane through column A's start, normal to
			' the rail axis, leaves only the separation along the rail. The column swap above does
			' not change this, because the plane is rebuilt through the original start first.
			Me.Item(P_SIDE_RAIL_BAY_SPAN).Value = EndAtProjLocalY.DistanceTo(pFarEnd)

			' The strut system fixes the four setting-outs from the span; "ThirdSpan" with a span
			' of 8400 gives 2800, 2800, 2800 and 0.
			Select Case Item(P_STRUT_SYSTEM_TYPE).Value
				Case "Standard"
					' A span of 5000 gives 2500 twice, 7500 gives 2500 three times, and zero or
					' anything above 9000 falls through to the Else branch.
					If Me.Item(P_SIDE_RAIL_BAY_SPAN).Value > 0 AndAlso Me.Item(P_SIDE_RAIL_BAY_SPAN).Value <= m_MidSpanLimit Then

						Me.Item(P_SETTINGOUT_1).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 2
						Me.Item(P_SETTINGOUT_2).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 2
						Me.Item(P_SETTINGOUT_3).Value = 0
						Me.Item(P_SETTINGOUT_4).Value = 0

					ElseIf Me.Item(P_SIDE_RAIL_BAY_SPAN).Value > m_MidSpanLimit AndAlso Me.Item(P_SIDE_RAIL_BAY_SPAN).Value <= m_ThirdSpanLimit Then

						Me.Item(P_SETTINGOUT_1).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 3
						Me.Item(P_SETTINGOUT_2).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 3
						Me.Item(P_SETTINGOUT_3).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 3
						Me.Item(P_SETTINGOUT_4).Value = 0

					Else
						' Spans outside both limits switch the stored system to "MidSpan", so
						' later runs take the "MidSpan" case directly; an information box tells
						' the user.
						Me.Item(P_STRUT_SYSTEM_TYPE).Value = "MidSpan"
						Me.Item(P_SETTINGOUT_1).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 2
						Me.Item(P_SETTINGOUT_2).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 2
						Me.Item(P_SETTINGOUT_3).Value = 0.0
						Me.Item(P_SETTINGOUT_4).Value = 0.0
						MsgBox(DatabaseUtilities.GetGUIString(83569), MsgBoxStyle.Information, DatabaseUtilities.GetUPSString(JointDialogCaption))

					End If

				Case "MidSpan"
					Me.Item(P_SETTINGOUT_1).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 2
					Me.Item(P_SETTINGOUT_2).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 2
					Me.Item(P_SETTINGOUT_3).Value = 0.0
					Me.Item(P_SETTINGOUT_4).Value = 0.0

				Case "ThirdSpan"
					Me.Item(P_SETTINGOUT_1).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 3
					Me.Item(P_SETTINGOUT_2).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 3
					Me.Item(P_SETTINGOUT_3).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 3
					Me.Item(P_SETTINGOUT_4).Value = 0.0

				Case "QuarterSpan"
					Me.Item(P_SETTINGOUT_1).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 4
					Me.Item(P_SETTINGOUT_2).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 4
					Me.Item(P_SETTINGOUT_3).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 4
					Me.Item(P_SETTINGOUT_4).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value / 4

				Case "UserDefined"
					' Only the fourth setting-out is derived: span 8000 with 2000, 3000 and 0
					' gives 3000.
					Me.Item(P_SETTINGOUT_4).Value = Me.Item(P_SIDE_RAIL_BAY_SPAN).Value - Me.Item(P_SETTINGOUT_1).Value - Me.Item(P_SETTINGOUT_2).Value - Me.Item(P_SETTINGOUT_3).Value
			End Select


			' Only positive setting-outs are copied into m_SettingOut, packed forward in order,
			' and ICount counts them; 3000, 0, 3000, 0 becomes 3000, 3000 with ICount 2.
			Dim pSettingOutArray(3) As Double
			pSettingOutArray(0) = Me.Item(P_SETTINGOUT_1).Value
			pSettingOutArray(1) = Me.Item(P_SETTINGOUT_2).Value
			pSettingOutArray(2) = Me.Item(P_SETTINGOUT_3).Value
			pSettingOutArray(3) = Me.Item(P_SETTINGOUT_4).Value

			Dim ICount As Integer = 0
			Dim RICount As Integer = 0

			For i As Short = 0 To 3
				If pSettingOutArray(i) > 0 Then
					m_SettingOut(RICount) = CType(pSettingOutArray(i), Single)
					RICount = RICount + 1
					ICount = ICount + 1
				End If
			Next i

			' The number of strut rows is one fewer than the number of positive setting-outs, so
			' ICount 3 gives 2.
			Me.Item(P_NUMBER_OF_ROWS).Value = (ICount - 1)

			' Preserve keeps earlier values; the brace loops overwrite the levels they visit.
			ReDim Preserve m_IsDiagonalBrace(m_NumberOfSideRails - 1)

			ReDim Preserve m_IsSingleDiagonalBrace(m_NumberOfSideRails - 1, 3)

			' Grip-length additions indexed by level and slot; the extra level row lets
			' CreateDiagonalBrace write at level + 1.
			ReDim m_BoltsAdditionalGripLenghts(m_NumberOfSideRails, 3)

			' Built before either brace pass because CreateBrace and CreateBraceCleat use it for
			' every brace fixing bolt.
			m_DiagonalBraceBoltsRole = ConstructRole(Me.Item(P_DB_FIXING_BOLTS_ROLE_NAME).Value & "#2", eClassType.BoltRole)
			Call Common.EnableBoltAttributes(m_DiagonalBraceBoltsRole)

			'reading levels from combo
			Dim strDBRailLevels As String = ""

			strDBRailLevels = CType(Me.Item(P_DIAGONAL_BRACE_RAIL_LEVELS).Value, String)
			Dim strLevelText() As String

			' Splitting an empty list yields a single empty entry, which matches no level number.
			strLevelText = strDBRailLevels.Split(",")


			m_4HolesMayReqd = False

			Dim diagonalOffset As Double = 100.0

			diagonalOffset = Me.Item(P_DDB_TOP_FIXING_OFFSET).Value

			' For non-restrained "RS" struts with at least one level listed, the middle
			' setting-outs are moved by half the DDB offset: with ICount 2, span 6000 and offset
			' 100 they become 2950 and 3050, moving the single strut 50 toward column A.
			If Me.Item(P_CLADDING_RESTRAINT).Value = "NonRestrained" Then
				If Me.Item(P_STRUT_TYPE).Value = "RS" Then
					If strLevelText.Length > 0 Then
						If strLevelText(0) <> "" Then
							' With ICount 4 at 2000 each and offset 100 the values become 2000,
							' 1950, 2050 and 2000, so cumulative strut positions are 2000, 3950
							' and 6000 and only the middle strut moves.
							If ICount = 4 Then
								'Base rail must be lowered
								m_SettingOut(1) -= 0.5 * diagonalOffset
								m_SettingOut(2) += 0.5 * diagonalOffset
								m_4HolesMayReqd = True
							End If

							If ICount = 2 Then
								m_SettingOut(0) -= 0.5 * diagonalOffset
								m_SettingOut(1) += 0.5 * diagonalOffset
								m_4HolesMayReqd = True
							End If
						End If
					End If
				End If
			End If


			'First pass checks the braces, second pass creates them
			For Me.m_LevelCount = 0 To (m_NumberOfSideRails - 2)
				' A level n (1-based) gets a brace only if its number appears in the comma list
				' from the combo.
				If Array.IndexOf(strLevelText, (m_LevelCount + 1).ToString) < 0 Then
					m_IsDiagonalBrace(m_LevelCount) = False
				Else
					m_IsDiagonalBrace(m_LevelCount) = True
				End If

				' Check pass: with IsBrace False, CreateBrace only tests the brace angle and
				' returns before making any member, and CreateFourHoles is skipped; a too-shallow
				' brace is reported by the message box inside CreateDiagonalBrace.
				If m_IsDiagonalBrace(m_LevelCount) Then
					m_IsDiagonalBrace(m_LevelCount) = CreateDiagonalBrace(pRailsList(m_LevelCount), pRailsList(m_LevelCount + 1), pCS, pColumnA, pColumnB, False)
				End If


			Next m_LevelCount

			' The build pass runs only for levels still flagged after the check pass, now with
			' IsBrace True so members, cleats, bolts and holes are created.
			For Me.m_LevelCount = 0 To (m_NumberOfSideRails - 2)
				If m_IsDiagonalBrace(m_LevelCount) Then
					' Building pass: the rails are passed in the same order as the checking pass,
					' with level as BottomRail and level+1 as TopRail.
					m_IsDiagonalBrace(m_LevelCount) = CreateDiagonalBrace(pRailsList(m_LevelCount), pRailsList(m_LevelCount + 1), pCS, pColumnA, pColumnB, True)
				End If
			Next m_LevelCount

			'Main loop
			Dim pRail0, pRail2 As StraightBeam
			Dim bIsRail2 As Boolean, pCurrentStrut As StraightBeam

			Dim pStrutArr(3) As Object

			' Every rail, the last included, goes through CreateStrut; for the last one pRail2 is
			' Nothing and bIsRail2 is False.
			For Me.m_LevelCount = 0 To m_NumberOfSideRails - 1

				pRail0 = pRailsList(m_LevelCount)	' Current rail
				If m_LevelCount = m_NumberOfSideRails - 1 Then
					bIsRail2 = False
					pRail2 = Nothing
				Else
					bIsRail2 = True
					pRail2 = pRailsList(m_LevelCount + 1)	' Next rail
				End If

				Dim strutOffset As Double = 0.0

				' Strut offsets are summed from the column line, so they restart at zero for each
				' rail.
				ColdRolledStrutTypeA.StrutOffsetAlongX = 0.0

				m_RowCount = 0
				Dim strut_dir_sign As Integer
				Do
					' The direction sign compares the row number with half the positive
					' setting-out count using real division: ICount 4 gives -1, 0, 1 for rows 0 to
					' 2, ICount 3 gives -1, 1, 1, and ICount 2 gives 0 for row 0.
					If (m_RowCount + 1) > ((ICount) / 2) Then
						strut_dir_sign = 1
					ElseIf ((ICount) / 2 = (m_RowCount + 1)) Then
						strut_dir_sign = 0
					Else
						strut_dir_sign = -1
					End If

					' strutOffset is the running sum, so with 3000, 3000, 3000 rows 0 and 1 sit at
					' 3000 and 6000.
					strutOffset += m_SettingOut(m_RowCount)
					' A strut is made at row r only when the distances before and after it are
					' both positive; with three setting-outs, row 2 is skipped when
					' m_SettingOut(3) is zero, leaving two struts.
					If m_SettingOut(m_RowCount) > 0 AndAlso m_SettingOut(m_RowCount + 1) > 0 Then


						' Role names append the level and row digits after a fixed marker, so each
						' strut gets its own role; level 1, row 2 appends "12".
						Dim strutsRole As Role = ConstructRole(Me.Item(P_STRUT_ROLE_NAME).Value & "#11" & m_LevelCount & m_RowCount, eClassType.BeamRole)
						Call Common.EnableBeamAttributes(strutsRole)
						ColdRolledStrutTypeA.Role_Struts = strutsRole

						Dim strutComponentsRole As Role = ConstructRole(Me.Item(P_STRUT_FIXING_ROLE_NAME).Value & "#1" & m_LevelCount & m_RowCount, eClassType.BeamRole)
						Call Common.EnableBeamAttributes(strutComponentsRole)
						ColdRolledStrutTypeA.Role_Strut_Components = strutComponentsRole

						ColdRolledStrutTypeA.CreateStrut(CType(strutOffset, Single), pRail0, pRail2, pCS, bIsRail2, m_LevelCount, m_IsDiagonalBrace(m_LevelCount), pCurrentStrut, pStrutArr(m_RowCount), strut_dir_sign, m_RowCount, "None", False, False)
						pStrutArr(m_RowCount) = pCurrentStrut
					End If

					m_RowCount += 1
				Loop While (m_RowCount < NO_OF_ROWS)

			Next m_LevelCount

			strDBRailLevels = ""

			' The upper bound is the rail count minus 1, so the loop covers levels 0 to rails
			' minus 2, the ones the brace loops set; with four rails and flags on levels 0 and 2
			' the list becomes "1,3".
			For i As Short = 0 To (m_IsDiagonalBrace.GetUpperBound(0) - 1)
				If m_IsDiagonalBrace(i) = True Then
					strDBRailLevels = strDBRailLevels & (i + 1).ToString & ","
				End If
			Next

			If strDBRailLevels.Length <> 0 Then
				' Drops the trailing comma; an empty string stays empty.
				strDBRailLevels = strDBRailLevels.Substring(0, strDBRailLevels.Length - 1)
			End If

			Me.Item(P_DIAGONAL_BRACE_RAIL_LEVELS).Value = strDBRailLevels


		Catch ex As COMException
			' Only COMExceptions are caught here; the caption text is shown as a string message
			' and the exception is rethrown to the caller.
			ThisJoint.DisplayStringMessage(UPSString, False)
			Throw ex
		End Try
	End Sub


	'////////////////////////////////////////////////////////
	'DS STANDARD INTERFACE BLOCK
	'////////////////////////////////////////////////////////
	Public Overrides Sub InField(ByVal pFiler As IFiler)

		' Reading is delegated to the base class; an error is shown in a message box and not
		' passed on.
		Try
			MyBase.InField(pFiler)

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, DatabaseUtilities.GetUPSString(JointDialogCaption))
		End Try

	End Sub
	''' <summary>
	''' Writing is delegated to the base class; type-load and COM errors show their full text, other
	''' errors only the message, and none is rethrown.
	''' </summary>
	Public Overrides Sub OutField(ByVal pFiler As IFiler)

		Try
			MyBase.OutField(pFiler)

		Catch te As TypeLoadException
			MsgBox(te.ToString, MsgBoxStyle.ApplicationModal)
		Catch ce As COMException
			MsgBox(ce.ToString, MsgBoxStyle.ApplicationModal)
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
		End Try

	End Sub


	'////////////////////////////////////////////////////////
	' GET USER PAGES
	'////////////////////////////////////////////////////////
	Public Overrides Sub GetUserPages(ByVal pagesRet As RulePageArray, ByVal pPropSheetData As PropertySheetData)
		' Sets the prompt and dialog title from the caption number, adds the three pages in
		' display order, then lets the base class fill the page array; errors are shown and not
		' passed on.
		Try
			ApplicationPrompt = CType(m_JointDialogCaption, Integer)

			Dialogs.MainTitle = CType(m_JointDialogCaption, Integer)
			Dialogs.FirstPageBitmap = 20954

			Dialogs.Add(New StrutSystemPage, 83771)
			Dialogs.Add(New DiagonalBracesPage, 83901)
			Dialogs.Add(New MineliaSideRailDiagonalBraceTopFixingPage, 83915)

			MyBase.GetUserPages(pagesRet, pPropSheetData)
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		End Try
	End Sub

	''' <summary>
	''' Declares to the export filer the enumerations, tables, GUI strings, messages and images the
	''' rule depends on; each call pairs one identifier with its export category.
	''' </summary>
	Public Overrides Sub GetExportData(ByVal pExportFiler As IRuleExportFiler)

		pExportFiler.ExportData("UK_CMB_AntiSagStrutSysType_2", eRuleExportDataType.eRuleEnum)             ' Strut System Types
		pExportFiler.ExportData("UK_CMB_RestraintType_4", eRuleExportDataType.eRuleEnum)                 ' Restraint Type
		pExportFiler.ExportData("UK_CMB_TopFixing", eRuleExportDataType.eRuleEnum)                       ' Top Fixing
		pExportFiler.ExportData("UK_CMB_TopFixing2", eRuleExportDataType.eRuleEnum)                      ' Top Fixing2
		pExportFiler.ExportData("WeldType", eRuleExportDataType.eRuleEnum)                               ' Weld Type
		pExportFiler.ExportData("UK_CMB_Location", eRuleExportDataType.eRuleUProperty)     ' Model Codelists Location Combo
		pExportFiler.ExportData("UK_CMB_EdgeDistType_2", eRuleExportDataType.eRuleUProperty)     ' Edge Distance Type

		pExportFiler.ExportData("UK_SPT_ColdRolledAccessories", eRuleExportDataType.eRuleEnum)          ' Antisag Members Data table
		pExportFiler.ExportData("UK_SPT_ColdRolledAccessoriesStds", eRuleExportDataType.eRuleEnum)          ' Antisag Members Standards table

		pExportFiler.ExportData(83771, eRuleExportDataType.eRuleUProperty)
		pExportFiler.ExportData(83775, eRuleExportDataType.eRuleUProperty)
		pExportFiler.ExportData(83776, eRuleExportDataType.eRuleUProperty)
		pExportFiler.ExportData(83777, eRuleExportDataType.eRuleUProperty)

		pExportFiler.ExportData(83902, eRuleExportDataType.eRuleUProperty)	 'Strut type
		pExportFiler.ExportData(83901, eRuleExportDataType.eRuleUProperty)   'Pattern position
		pExportFiler.ExportData(83904, eRuleExportDataType.eRuleUProperty)   'MinAngleOfDiagonalBrace
		pExportFiler.ExportData(83905, eRuleExportDataType.eRuleUProperty)   'Restraint Type

		pExportFiler.ExportData(83923, eRuleExportDataType.eRuleUProperty)	 'DBTFP   UpperWeldTypeTopFixingPlate
		pExportFiler.ExportData(83924, eRuleExportDataType.eRuleUProperty)   'DBTFP   UpperWeldSurfaceShapeTopFixingPlate
		pExportFiler.ExportData(83925, eRuleExportDataType.eRuleUProperty)   'DBTFP   UpperWeldPreparationTopFixingPlate
		pExportFiler.ExportData(83926, eRuleExportDataType.eRuleUProperty)   'DBTFP   UpperWeldSizeTopFixingPlate
		pExportFiler.ExportData(83927, eRuleExportDataType.eRuleUProperty)   'DBTFP   LowerWeldTypeTopFixingPlate
		pExportFiler.ExportData(83928, eRuleExportDataType.eRuleUProperty)   'DBTFP   LowerWeldSurfaceShapeTopFixingPlate
		pExportFiler.ExportData(83929, eRuleExportDataType.eRuleUProperty)   'DBTFP   LowerWeldPreparationTopFixingPlate

		pExportFiler.ExportData(83915, eRuleExportDataType.eRuleUProperty)   'Fixing Plate Projection
		pExportFiler.ExportData(83916, eRuleExportDataType.eRuleUProperty)	 'Fixing Plate Width
		pExportFiler.ExportData(83917, eRuleExportDataType.eRuleUProperty)   'Fixing Plate Thickness
		pExportFiler.ExportData(83918, eRuleExportDataType.eRuleUProperty)   'Bracket Position
		pExportFiler.ExportData(83837, eRuleExportDataType.eRuleUProperty)   'Position of Bracket

		pExportFiler.ExportData(83919, eRuleExportDataType.eRuleUProperty)   'Upper Weld Type
		pExportFiler.ExportData(83920, eRuleExportDataType.eRuleUProperty)   'Upper Weld Surface Shape
		pExportFiler.ExportData(83921, eRuleExportDataType.eRuleUProperty)	 'Surface Shape
		pExportFiler.ExportData(83922, eRuleExportDataType.eRuleUProperty)   'Weld preparation

		pExportFiler.ExportData(83516, eRuleExportDataType.eRuleErrMsg)      'Parts_Info
		pExportFiler.ExportData(83517, eRuleExportDataType.eRuleErrMsg)      'LocationOptions_Info
		pExportFiler.ExportData(83519, eRuleExportDataType.eRuleErrMsg)      'GuageLines_Info

		pExportFiler.ExportData(83550, eRuleExportDataType.eRuleErrMsg)      'Invalid Braces
		pExportFiler.ExportData(83551, eRuleExportDataType.eRuleErrMsg)      'New Member
		pExportFiler.ExportData(83552, eRuleExportDataType.eRuleErrMsg)      'New Standard
		pExportFiler.ExportData(83553, eRuleExportDataType.eRuleErrMsg)      'Remove Standard
		pExportFiler.ExportData(83554, eRuleExportDataType.eRuleErrMsg)      'Current Std
		pExportFiler.ExportData(83555, eRuleExportDataType.eRuleErrMsg)      'Change of Spec
		pExportFiler.ExportData(83556, eRuleExportDataType.eRuleErrMsg)      'Crt Console Stds
		pExportFiler.ExportData(83557, eRuleExportDataType.eRuleErrMsg)      'Crt Parts Possible
		pExportFiler.ExportData(83558, eRuleExportDataType.eRuleErrMsg)      'Crt Parts Not allowed
		pExportFiler.ExportData(83559, eRuleExportDataType.eRuleErrMsg)      'Messages
		pExportFiler.ExportData(83560, eRuleExportDataType.eRuleErrMsg)      'Not resolved


		pExportFiler.ExportData(20954, eRuleExportDataType.eImage)           'Antisag Type 4 image
		pExportFiler.ExportData(20955, eRuleExportDataType.eImage)           'Antisag Type 5 image
		pExportFiler.ExportData(20956, eRuleExportDataType.eImage)           'Antisag Type 6 image
		pExportFiler.ExportData(20962, eRuleExportDataType.eImage)           'Antisag image


	End Sub


	'////////////////////////////////////////////////////////
	' PRIVATE METHODS
	'////////////////////////////////////////////////////////

	Private Function CreateDiagonalBrace(ByRef BottomRail As StraightBeam, ByRef TopRail As StraightBeam, ByVal SysCS As CS3d, ByRef Support1 As StraightBeam, ByRef Support2 As StraightBeam, ByVal IsBrace As Boolean) As Boolean


		' Builds, or with IsBrace False only checks, the braces for one level between BottomRail
		' and TopRail: a left brace from the first strut to Support1, a pair of double braces
		' around the middle when a fourth setting-out exists, and a right brace to Support2.
		' Points are kept in world coordinates while DBCS is moved and turned step by step, and
		' results go to m_IsSingleDiagonalBrace and m_IsDiagonalBrace at m_LevelCount.
		Dim bSingleBrace As Boolean = False

		Dim DBCS As New CS3d

		Dim DBStartPoint As New Point3d
		Dim DBEndPoint As New Point3d
		Dim DBOffsetZVector As New Vector3d

		'DB start point
		DBCS.Matrix3d = SysCS.Matrix3d
		DBCS.Origin = SysCS.Origin
		' DBCS starts at the bay origin and moves along X to the first strut and along Z by the
		' sum of both gauges.
		DBCS.TranslateCS(ConstructVector3d(m_SettingOut(0), 0.0, m_SideRailGuageLine1 + m_SideRailGuageLine2))

		' The origin is replaced by the point where the DBCS Y axis through it meets the bottom
		' rail, which becomes the brace start.
		IntersectionOfAxisAndBody(DBCS.Origin, DBCS.YAxis, BottomRail, DBCS.Origin)


		'Find DB end point coordinates
		DBStartPoint.setFrom(DBCS.Origin)
		DBCS.Origin = DBStartPoint 'set origin at hole pattern centre
		DBOffsetZVector.setFrom(DBCS.XAxis)

		' Half a hole pitch back toward column A: a pitch of 70 moves the point 35.
		DBOffsetZVector.Multiply(m_StrutHolesPitchAlong / (-2.0)) 'move half a hole pitch
		DBStartPoint.Add(DBOffsetZVector)

		IntersectionOfAxisAndBody(DBStartPoint, DBCS.YAxis, TopRail, DBEndPoint)

		' The end point first sits above the shifted start; adding minus the first setting-out
		' plus half the pitch brings it back to the column line: with 3000 and pitch 70 the start
		' moved -35 and the end moves another -2965, -3000 in total.
		DBOffsetZVector.setFrom(ConstructVector3d(m_SettingOut(0) * -1 - (m_StrutHolesPitchAlong / (-2.0)), 0.0, 0.0))
		DBOffsetZVector.TransformBy(DBCS.Matrix3d)
		DBEndPoint.Add(DBOffsetZVector)


		Dim currentSupport As StraightBeam
		currentSupport = Support1
		' A column whose Z axis is parallel to the rail's X axis is fixing type 2, otherwise type
		' 1.
		If (currentSupport.getSysCSStart.ZAxis.IsParallelWith(BottomRail.getSysCSStart.XAxis)) Then
			Item(P_DB_TOP_FIXING_TYPE_LEFT).Value = 2
		Else
			Item(P_DB_TOP_FIXING_TYPE_LEFT).Value = 1
		End If

		Dim distanceBetweenPoints As Double

		'strut top end to first holes point
		If Me.Item(P_TOP_FIXING_LEFT).Value <> "RailCleat" Then
			' On type 2 columns "RigidFix" is upgraded to "RigidFixPlate"; on type 1 columns any
			' non-cleat choice, "RigidFixPlate" and "RigidFixCleat" included, is forced to
			' "RigidFix", so "RigidFixCleat" survives only on type 2 columns.
			If Me.Item(P_DB_TOP_FIXING_TYPE_LEFT).Value = 2 Then
				If Me.Item(P_TOP_FIXING_LEFT).Value = "RigidFix" Then
					Me.Item(P_TOP_FIXING_LEFT).Value = "RigidFixPlate"
				End If
			Else
				If Me.Item(P_TOP_FIXING_LEFT).Value <> "RigidFix" Then
					Me.Item(P_TOP_FIXING_LEFT).Value = "RigidFix"
				End If
			End If

			Dim BraceLeftTopIntersectionPoint As New Point3d
			' The end point is projected along DBCS Z onto the column's bearing face; a gap above
			' 400 abandons the rigid fixing for a rail cleat with the table's cleat set-outs.
			IntersectionOfAxisAndBody(DBEndPoint, DBCS.ZAxis, currentSupport, BraceLeftTopIntersectionPoint, eBodyContext.BEARING_SUPPORT)
			distanceBetweenPoints = BraceLeftTopIntersectionPoint.DistanceTo(DBEndPoint)

			If distanceBetweenPoints > 400 Then
				Me.Item(P_TOP_FIXING_LEFT).Value = "RailCleat"
				m_SettingOutXLeft = m_SettingOutXCleat
				m_SettingOutYLeft = m_SettingOutYCleat
			Else
				If Item(P_TOP_FIXING_LEFT).Value = "RigidFixCleat" Then
					' For a cleat on the column the X set-out is half the column width plus 42, so
					' 142 for a 200-wide column.
					m_SettingOutXLeft = CType((currentSupport.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_WIDTH) / 2.0) + 42.0, Single)
				End If
			End If

		Else
			m_SettingOutXLeft = m_SettingOutXCleat
			m_SettingOutYLeft = m_SettingOutYCleat
		End If

		' The end point moves along X into the bay and down along Y by the left set-outs, 35 and
		' 100 with the defaults.
		DBOffsetZVector.setFrom(ConstructVector3d(CType(m_SettingOutXLeft, Double), (m_SettingOutYLeft * -1), 0.0))
		DBOffsetZVector.TransformBy(DBCS.Matrix3d)

		DBEndPoint.Add(DBOffsetZVector)


		' DBCS gets a quarter turn about X only while the member is created and is turned back
		' afterwards, so later translations keep the bay orientation.
		DBCS.RotateCSAroundX(PI / 2)
		Dim SecondSupportsCount As Integer = 0

		' The left brace result goes to slot 0; the measured gap is passed as the cleat offset,
		' and stays 0 when the rail-cleat path skipped the measurement.
		m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) = CreateBrace(DBStartPoint, DBEndPoint, DBCS, SysCS, Me.Item(P_TOP_FIXING_LEFT).Value, -1, distanceBetweenPoints, Support1, SecondSupportsCount, IsBrace)
		DBCS.RotateCSAroundX(-PI / 2)

		If Not m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) Then
			m_IsDiagonalBrace(Me.m_LevelCount) = False
		End If



		' The start point is held in DBCS local coordinates so it can be re-expressed after DBCS
		' moves.
		DBStartPoint.TransformBy(DBCS.Matrix3d.Inverse)

		Dim CleatHolePoint As New Point3d

		Dim DBCleatBoltCS As New CS3d


		' A fourth positive setting-out adds two double braces from the second strut up to the top
		' rail, one toward each side; the brace section name and hole pitch are swapped for
		' double-brace values here and restored at the end of the block.
		If m_SettingOut(3) > 0 Then

			Dim pTempPoint As New Point3d
			Dim tempStrutHolesPitchAlong As Double
			Dim shiftToDB As Integer = 1
			Dim tempSectionName As String

			tempSectionName = m_DiagonalBraceSectionName
			tempStrutHolesPitchAlong = m_StrutHolesPitchAlong

			' For "RS" struts the pitch becomes the DDB offset, and shiftToDB doubles that pitch
			' in the second brace's end offset.
			If Me.Item(P_STRUT_TYPE).Value = "RS" Then
				m_StrutHolesPitchAlong = Me.Item(P_DDB_TOP_FIXING_OFFSET).Value
				shiftToDB = 2
			End If
			m_DiagonalBraceSectionName = m_DoubleDiagonalBraceSectionName

			pTempPoint.setFrom(DBEndPoint)

			'Create first brace of the two
			DBCS.TranslateCS(ConstructVector3d(m_SettingOut(1), 0.0, 0.0))
			DBStartPoint.TransformBy(DBCS.Matrix3d)
			IntersectionOfAxisAndBody(DBStartPoint, SysCS.YAxis, TopRail, DBEndPoint)
			DBOffsetZVector.setFrom(SysCS.XAxis)
			DBOffsetZVector.Normalize()
			' The end point is pulled back by the second setting-out less the pitch: 2000 and 70
			' give 1930.
			DBOffsetZVector.Multiply((m_SettingOut(1) - m_StrutHolesPitchAlong) * (-1))
			DBEndPoint.Add(DBOffsetZVector)

			DBOffsetZVector.setFrom(SysCS.YAxis)
			DBOffsetZVector.Normalize()
			DBOffsetZVector.Multiply((m_SettingOutYCleat - 4) * (-1))
			DBCS.RotateCSAroundX(PI / 2)
			' Slot 1 receives the first double brace's result; the counter is raised again before
			' the right brace.
			SecondSupportsCount += 1
			' Both double braces report into column 1 of m_IsSingleDiagonalBrace for this level.
			m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) = CreateBrace(DBStartPoint, DBEndPoint, DBCS, SysCS, "DoubleBrace", -1, 0.0, TopRail, SecondSupportsCount, IsBrace, TopRail)
			DBCS.RotateCSAroundX(-PI / 2)

			If Not m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) Then
				m_IsDiagonalBrace(Me.m_LevelCount) = False
			End If

			CleatHolePoint.setFrom(DBStartPoint) 'point for cleat creation: middle of first diagonal brace

			' When m_4HolesMayReqd is set the start moves back by the DDB offset; in the build
			' pass bolts and holes go at a base point moved forward twice that offset, one offset
			' ahead of the original start.
			If m_4HolesMayReqd Then
				DBOffsetZVector.setFrom(SysCS.XAxis)
				DBOffsetZVector.Normalize()
				DBOffsetZVector.Multiply(Me.Item(P_DDB_TOP_FIXING_OFFSET).Value * (-1.0))
				DBStartPoint.Add(DBOffsetZVector)
				If IsBrace Then
					Dim p_base As New Point3d
					p_base.setFrom(DBStartPoint)
					DBOffsetZVector.Multiply(-2.0)
					p_base.Add(DBOffsetZVector)
					DBCleatBoltCS.Matrix3d = SysCS.Matrix3d
					DBCleatBoltCS.Origin = p_base
					Me.CreateFourHoles(DBCleatBoltCS, BottomRail)
				End If
			End If

			DBStartPoint.TransformBy(DBCS.Matrix3d.Inverse) 'use start point for base coordinates

			' Half a turn about Y mirrors DBCS so the second double brace runs the other way.
			DBCS.RotateCSAroundY(PI)

			DBStartPoint.TransformBy(DBCS.Matrix3d) 'use start point origin for new coord sys.
			DBOffsetZVector.setFrom(SysCS.XAxis)
			DBOffsetZVector.Normalize()
			' The end point moves forward by the second and third setting-outs less pitch times
			' shiftToDB: 2000 + 2000 - 70 = 3930 for "VS" struts.
			DBOffsetZVector.Multiply(m_SettingOut(1) + m_SettingOut(2) - (m_StrutHolesPitchAlong * shiftToDB))
			DBEndPoint.Add(DBOffsetZVector)

			DBCS.RotateCSAroundX(-PI / 2)
			bSingleBrace = CreateBrace(DBStartPoint, DBEndPoint, DBCS, SysCS, "DoubleBrace", 1, 0.0, TopRail, SecondSupportsCount, IsBrace, TopRail)
			' For "VS" struts each successful double brace adds 6 to the grip length of bolts at
			' the next level, slots 0 and 2.
			If (Me.Item(P_STRUT_TYPE).Value = "VS") Then
				If m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) = True Then
					m_BoltsAdditionalGripLenghts(Me.m_LevelCount + 1, SecondSupportsCount - 1) = 6
				End If
			End If
			If (Me.Item(P_STRUT_TYPE).Value = "VS") Then
				If bSingleBrace = True Then
					m_BoltsAdditionalGripLenghts(Me.m_LevelCount + 1, SecondSupportsCount + 1) = 6
				End If
			End If

			If bSingleBrace Then
				m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) = True
			Else
				m_IsDiagonalBrace(Me.m_LevelCount) = False
			End If

			DBCS.RotateCSAroundX(PI / 2)

			' Start and end are restored from the saved cleat point and first end point and DBCS
			' is turned back, before the section name and pitch are restored.
			DBStartPoint.setFrom(CleatHolePoint)
			DBEndPoint.setFrom(pTempPoint)

			DBStartPoint.TransformBy(DBCS.Matrix3d.Inverse)
			DBCS.RotateCSAroundY(PI)

			m_DiagonalBraceSectionName = tempSectionName
			m_StrutHolesPitchAlong = tempStrutHolesPitchAlong
		End If

		' DBCS moves to the strut where the right brace starts: with four setting-outs from the
		' second strut to the third, with three from the first to the second, and with two it
		' stays at the single strut, where extra bolts and holes may be added.
		If m_SettingOut(2) > 0 AndAlso m_SettingOut(3) > 0 Then
			DBCS.TranslateCS(ConstructVector3d(m_SettingOut(2), 0.0, 0.0))
			SecondSupportsCount += 1
		ElseIf m_SettingOut(2) > 0 Then
			DBCS.TranslateCS(ConstructVector3d(m_SettingOut(1), 0.0, 0.0))
			SecondSupportsCount += 1
		Else
			' Same offset step as in the double-brace block, but the vector is taken into DBCS
			' local coordinates because the start is local here; the temporary half turn about Y
			' is undone after the holes.
			If m_4HolesMayReqd Then
				DBOffsetZVector.setFrom(SysCS.XAxis)
				DBOffsetZVector.Normalize()
				DBOffsetZVector.Multiply(Me.Item(P_DDB_TOP_FIXING_OFFSET).Value * (-1.0))
				DBOffsetZVector.TransformBy(DBCS.Matrix3d.Inverse)
				DBStartPoint.Add(DBOffsetZVector)
				If IsBrace Then
					DBCleatBoltCS.Matrix3d = SysCS.Matrix3d
					Dim p_base As New Point3d
					p_base.setFrom(DBStartPoint)
					DBCS.RotateCSAroundY(PI)
					p_base.TransformBy(DBCS.Matrix3d)
					DBCleatBoltCS.Origin = p_base
					Me.CreateFourHoles(DBCleatBoltCS, BottomRail)
					DBCS.RotateCSAroundY(PI)
				End If
			End If
		End If


		' Half a turn about Y mirrors DBCS for the right brace before the start point returns to
		' world coordinates.
		DBCS.RotateCSAroundY(PI)
		DBStartPoint.TransformBy(DBCS.Matrix3d)
		'Shifting session RS to the VS holes in case of 2 bracings
		If m_SettingOut(3) > 0 Then
			' For "VS" struts on double-brace levels the start moves one pitch along X.
			If Me.Item(P_STRUT_TYPE).Value = "VS" Then
				DBOffsetZVector.setFrom(SysCS.XAxis)
				DBOffsetZVector.Normalize()
				DBOffsetZVector.Multiply(m_StrutHolesPitchAlong)
				DBStartPoint.Add(DBOffsetZVector)
			End If
		End If

		'DB end point at last column web centre line
		DBOffsetZVector.setFrom(SysCS.XAxis)
		DBOffsetZVector.Normalize()
		' The end point still carries the left X set-out, so adding the summed setting-outs minus
		' that value puts it on column B's line: 3000 + 3000 - 35 = 5965 in a 6000 bay.
		DBOffsetZVector.Multiply(m_SettingOut(0) + m_SettingOut(1) + m_SettingOut(2) + m_SettingOut(3) - m_SettingOutXLeft)

		DBEndPoint.Add(DBOffsetZVector)

		currentSupport = Support2
		' Same fixing-type rule and 400 fallback as on the left side, applied to Support2.
		If (currentSupport.getSysCSStart.ZAxis.IsParallelWith(BottomRail.getSysCSStart.XAxis)) Then
			Item(P_DB_TOP_FIXING_TYPE_RIGHT).Value = 2
		Else
			Item(P_DB_TOP_FIXING_TYPE_RIGHT).Value = 1
		End If

		'strut top end to last holes point
		If Me.Item(P_TOP_FIXING_RIGHT).Value <> "RailCleat" Then
			If Me.Item(P_DB_TOP_FIXING_TYPE_RIGHT).Value = 2 Then
				If Me.Item(P_TOP_FIXING_RIGHT).Value = "RigidFix" Then
					Me.Item(P_TOP_FIXING_RIGHT).Value = "RigidFixPlate"
				End If
			Else
				If Me.Item(P_TOP_FIXING_RIGHT).Value <> "RigidFix" Then
					Me.Item(P_TOP_FIXING_RIGHT).Value = "RigidFix"
				End If
			End If

			Dim BraceRightLowerIntersectionPoint As New Point3d
			IntersectionOfAxisAndBody(DBEndPoint, DBCS.ZAxis, currentSupport, BraceRightLowerIntersectionPoint, eBodyContext.BEARING_SUPPORT)
			distanceBetweenPoints = BraceRightLowerIntersectionPoint.DistanceTo(DBEndPoint)

			If distanceBetweenPoints > 400 Then
				Me.Item(P_TOP_FIXING_RIGHT).Value = "RailCleat"
				m_SettingOutXRight = m_SettingOutXCleat
				m_SettingOutYRight = m_SettingOutYCleat
			Else
				If Me.Item(P_TOP_FIXING_RIGHT).Value = "RigidFixCleat" Then
					m_SettingOutXRight = CType((currentSupport.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_WIDTH) / 2.0) + 42.0, Single)
				End If
			End If

		Else
			m_SettingOutXRight = m_SettingOutXCleat
			m_SettingOutYRight = m_SettingOutYCleat
		End If

		' With equal set-outs and matching fixing types the right side copies the left fixing name
		' and set-outs, overriding what was chosen above.
		If Me.Item(P_EQUAL_SETTINGOUT).Value = 1 Then
			If Me.Item(P_DB_TOP_FIXING_TYPE_LEFT).Value = Me.Item(P_DB_TOP_FIXING_TYPE_RIGHT).Value Then
				Me.Item(P_TOP_FIXING_RIGHT).Value = Me.Item(P_TOP_FIXING_LEFT).Value
				m_SettingOutXRight = m_SettingOutXLeft
				m_SettingOutYRight = m_SettingOutYLeft
			End If
		End If

		DBOffsetZVector.setFrom(SysCS.YAxis)
		DBOffsetZVector.Normalize()
		' The end already sits YLeft below the top rail; adding YLeft minus YRight leaves it
		' YRight below, so 100 and 60 raise it by 40.
		DBOffsetZVector.Multiply(m_SettingOutYLeft - m_SettingOutYRight)
		DBEndPoint.Add(DBOffsetZVector)


		DBOffsetZVector.setFrom(SysCS.XAxis)
		DBOffsetZVector.Normalize()
		' The end is then pulled back from column B's line into the bay by the right X set-out.
		DBOffsetZVector.Multiply(m_SettingOutXRight * (-1))
		DBEndPoint.Add(DBOffsetZVector)

		' The mirror is undone and a quarter turn about X is applied for the right brace's member
		' creation; the quarter turn is reversed after CreateBrace.
		DBCS.RotateCSAroundY(-PI)
		DBCS.RotateCSAroundX(-PI / 2)


		' The right brace result goes to the slot SecondSupportsCount has reached, which is 0, 1
		' or 2 depending on how many setting-outs are positive.
		bSingleBrace = CreateBrace(DBStartPoint, DBEndPoint, DBCS, SysCS, Me.Item(P_TOP_FIXING_RIGHT).Value, 1, distanceBetweenPoints, Support2, SecondSupportsCount, IsBrace)

		If bSingleBrace Then
			m_IsSingleDiagonalBrace(Me.m_LevelCount, SecondSupportsCount) = True
		Else
			m_IsDiagonalBrace(Me.m_LevelCount) = False
		End If

		DBCS.RotateCSAroundX(PI / 2)

		' The message text is formatted with the 1-based level number and the minimum brace angle.
		If Not m_IsDiagonalBrace(Me.m_LevelCount) Then
			MsgBox(String.Format(DatabaseUtilities.GetGUIString(83594) & " " & DatabaseUtilities.GetGUIString(83599) & " " & DatabaseUtilities.GetGUIString(83595), Me.m_LevelCount + 1, Item(P_MINIMUM_DB_ANGLE).Value), MsgBoxStyle.Information, DatabaseUtilities.GetUPSString(JointDialogCaption))
			CreateDiagonalBrace = True
		Else
			CreateDiagonalBrace = True
		End If


	End Function

	''' <summary>
	''' Creates one brace member from StartPoint to EndPoint with the section, shortening and top
	''' fixing that TopFixType selects, or with IsBrace False only reports whether the brace angle
	''' is acceptable. LeftOrRight (-1 or 1) picks the role suffix and the plate and cleat
	''' directions, while CurrentRow and m_LevelCount make role names unique; the offsets applied to
	''' the points for the fixing are reversed before the result is returned.
	''' </summary>
	Private Function CreateBrace(ByVal StartPoint As Point3d, _
								 ByVal EndPoint As Point3d, _
								 ByVal CS As CS3d, _
								 ByVal SysCS As CS3d, _
								 ByVal TopFixType As String, _
								 ByVal LeftOrRight As Short, _
								 ByVal CleatOffset As Double, _
								 ByRef Support As StraightBeam, _
								 ByVal CurrentRow As Integer, _
								 ByVal IsBrace As Boolean, _
								 Optional ByRef TopSideRail As StraightBeam = Nothing) As Boolean

		Dim BraceBolt As Bolt
		Dim bracketOffset As Single
		Dim bResult As Boolean = True
		Dim BraceSectionType As String = m_DiagonalBraceTypeNameText
		Dim BraceSectionName As String = m_DiagonalBraceSectionName
		Dim pInnerLine As New Vector3d
		pInnerLine.setFrom(EndPoint.Subtract(StartPoint))

		' Angle between the brace and the bay Y axis in degrees; with the default 30 minimum, a
		' rise of 1000 over a run of 2000 gives about 63.4, above 60, so the brace counts as too
		' shallow.
		If (pInnerLine.GetAngle(SysCS.YAxis) * 180 / PI) > (90 - Item(P_MINIMUM_DB_ANGLE).Value) Then
			If IsBrace = False Then
				Return False
			Else
				bResult = True
				' In the build pass a too-shallow brace is still created, with a fixed section
				' type and name pair chosen by ManufacturerName, and the result stays True.
				If ManufacturerName = "Mivira" Then
					BraceSectionType = "Mivira Purlin Cleat"
					BraceSectionName = "MINELIA-Unavailable"
				Else
					BraceSectionType = "Jalvitix Purlin Cleat"
					BraceSectionName = "TELROZA-Unavailable"
				End If

			End If
		Else
			' In the check pass an acceptable angle returns True before any object is made.
			If IsBrace = False Then
				Return True
			End If
		End If

		Dim VOffsetVectorZ As New Vector3d
		Dim VOffsetVectorZCleat As New Vector3d
		Dim VOffsetVectorY As New Vector3d

		VOffsetVectorZ.setFrom(SysCS.ZAxis)
		VOffsetVectorZ.Normalize()
		VOffsetVectorZCleat.setFrom(SysCS.ZAxis)
		VOffsetVectorZCleat.Normalize()
		Dim shiftAwayFromRail As Boolean = False
		VOffsetVectorY.setFrom(SysCS.YAxis)
		VOffsetVectorY.Normalize()

		Dim braceRollAngle As Double = 0.0
		Dim drawFarRail As Boolean = False

		' Rail-cleat ends: the bracket row sets cleat mirroring and a quarter-turn brace roll; the
		' points move across the rail by the reference-hole offset (plus gauge 2 when there is one
		' reference hole), the end moves by minus the bracket offset along bay Y, and both move by
		' the brace-from-bracket offset, which is taken off again after the cleat is made.
		If TopFixType = "RailCleat" Then
			Dim pDBFBTable As OdbcTable = New OdbcTable
			pDBFBTable.SetCurrent("AstorRules.UK_SPT_CR_Acc_DBandFB_SR")
			pDBFBTable.SetCurrentKey("SR_RC_DBFB_" + m_MemberStandards + "_" + Trim(Str(m_DBFBStds)))

			If m_FBOrientationWithColumn = 1 Then
				drawFarRail = False
			Else
				drawFarRail = True
			End If

			' For rail-cleat ends this field takes the bracket's reference-hole offset, which
			' CreateBraceCleat uses to place its second hole.
			m_DiagonalBraceOffset_Z_RailCleat = CType(m_FBOffsetfromRefHoles, Single)

			If m_DBOrientationWithColumn = 1 Then
				braceRollAngle = -PI / 2
			Else
				braceRollAngle = PI / 2
			End If

			If m_FBRefHoles > 1 Then
				VOffsetVectorZ.Multiply(-m_FBOffsetfromRefHoles)
			Else
				VOffsetVectorZ.Multiply(-(m_FBOffsetfromRefHoles + m_SideRailGuageLine2))
			End If

			VOffsetVectorZCleat.Multiply(m_DBOffsetFromFB)

			StartPoint.Add(VOffsetVectorZ) 'side rail y plane
			EndPoint.Add(VOffsetVectorZ)   'top rail y plane

			VOffsetVectorY.Multiply(-m_FBOffsetFromRail)
			EndPoint.Add(VOffsetVectorY)

			StartPoint.Add(VOffsetVectorZCleat)
			EndPoint.Add(VOffsetVectorZCleat)
			VOffsetVectorZCleat.Multiply(-1)
			shiftAwayFromRail = True
		Else
			' Other fixings get no Y shift, because the Y vector is scaled to zero, and move
			' across the rail by the table's Z offset.
			VOffsetVectorY.Multiply(0.0)
			VOffsetVectorZ.Multiply(-m_DiagonalBraceOffset_Z)
			StartPoint.Add(VOffsetVectorZ)
			EndPoint.Add(VOffsetVectorZ)
		End If

		Dim BraceCS As New CS3d
		Dim BraceMember As StraightBeam
		Dim BracePlaneShort As New plane
		Dim BraceShort As New Point3d
		Dim BraceShortVector As New Vector3d

		Dim BraceCleatHoleCS As New CS3d
		Dim BraceCleatHoles As AstObjectsArr = ThisJoint.CreateObjectsArray

		' braceRollAngle is +-PI / 2 only for RailCleat and 0 otherwise, so other fixings get no
		' extra roll. The rotation is reversed straight after the beam is created, so CS ends in
		' the orientation it arrived with.
		CS.RotateCSAroundY(braceRollAngle)

		If LeftOrRight < 0 Then
			' The role name ends with the level, the row and 1 for a left brace or 2 for a right
			' brace, so both braces of a level get distinct roles.
			m_DiagonalBraceRole = ConstructRole(Me.Item(P_DIAGONAL_BRACE_ROLE_NAME).Value & "#12" & m_LevelCount & CurrentRow & 1, eClassType.BeamRole)
		Else
			m_DiagonalBraceRole = ConstructRole(Me.Item(P_DIAGONAL_BRACE_ROLE_NAME).Value & "#12" & m_LevelCount & CurrentRow & 2, eClassType.BeamRole)
		End If

		Call Common.EnableBeamAttributes(m_DiagonalBraceRole)

		BraceMember = ThisJoint.CreateStraightBeam(BraceSectionType, BraceSectionName, m_DiagonalBraceRole, StartPoint, EndPoint, CS)

		CS.RotateCSAroundY(-braceRollAngle)

		BraceMember.Material = Me.Item(P_DIAGONAL_BRACE_MATERIAL).Value
		BraceMember.Coating = Me.Item(P_DIAGONAL_BRACE_COATING).Value
		BraceMember.Denotation = Me.Item(P_DIAGONAL_BRACE_NAME).Value
		BraceMember.ItemNumber = Me.Item(P_DIAGONAL_BRACE_COMMODITY).Value
		BraceMember.IsMainPart = True
		BraceMember.MainPartPrefix = Me.Item(P_DIAGONAL_BRACE_PREFIX).Value

		'Add the brace to the results
		ResultObjects.Add(BraceMember)

		BraceMember.SetBeamRefAxis(eProfRefAxis.PROF_CGWITHCUT)


		' The start cut plane passes through the point m_DiagonalBraceShorternStart along the
		' brace from its start and is normal to the brace.
		BraceShort.setFrom(StartPoint)

		BraceShortVector = EndPoint.Subtract(StartPoint)

		BraceShortVector.Normalize()
		BraceShortVector.Multiply(m_DiagonalBraceShorternStart)

		BraceShort.Add(BraceShortVector)
		BraceShortVector.Normalize()

		BracePlaneShort.CreateFromPointAndNormal(BraceShort, BraceShortVector)

		'Shorten the brace's start point
		ResultObjects.Add(BraceMember.addBeamShortening(eBeamEnd.START_, BracePlaneShort))


		BraceShort.setFrom(EndPoint)

		' Double braces reuse the start shortening length at the end, measured back from the end
		' point; other fixings use m_DiagonalBraceShorternEnd along the brace from the end and get
		' a bolt at the end point.
		If TopFixType = "DoubleBrace" Then
			BraceShortVector.Multiply(m_DiagonalBraceShorternStart * -1)
			BraceShort.Add(BraceShortVector)
			BraceShortVector.Normalize()

			BracePlaneShort.CreateFromPointAndNormal(BraceShort, BraceShortVector)
		Else
			BraceShortVector.Multiply(m_DiagonalBraceShorternEnd)
			BraceShort.Add(BraceShortVector)
			BraceShortVector.Normalize()

			BracePlaneShort.CreateFromPointAndNormal(BraceShort, BraceShortVector)

			' The bolt coordinate system is the member's end system placed at the end point and
			' turned a quarter turn; the bolt is later connected to the brace through
			' BraceCleatHoles.
			BraceCleatHoleCS = BraceMember.getSysCSEnd
			BraceCleatHoleCS.Origin = EndPoint
			BraceCleatHoleCS.RotateCSAroundX(-PI / 2)

			BraceCleatHoles.Add(BraceMember)

			BraceBolt = ThisJoint.CreateBoltInfinitMid(m_DiagonalBraceBoltsRole, Me.Item(P_DB_FIXING_BOLTS_GRADE).Value, Me.Item(P_DB_FIXING_BOLTS_TYPE).Value, 0, 0, 1, 1, m_DiagonalBraceCleatBoltDia, BraceCleatHoleCS)
			BraceBolt.SetHoleTolerance(2.0, True)
			BraceBolt.BoltSet = Me.Item(P_DB_FIXING_BOLTS_ASSEMBLY).Value

		End If
		'Shorten the brace's  end point
		ResultObjects.Add(BraceMember.addBeamShortening(eBeamEnd.END_, BracePlaneShort))

		' Extra bolt binding length follows what the bolt passes through: 5 for cleats, the column
		' web thickness for "RigidFix", and the plate thickness for "RigidFixPlate".
		If TopFixType = "RailCleat" Then

			'create Cleat at end point
			Dim cleatPoint As New Point3d

			cleatPoint.setFrom(EndPoint)

			' The cleat point drops the brace-from-bracket offset added earlier, so the cleat sits
			' at the bracket position; the same offset is then removed from the start and end
			' points.
			If shiftAwayFromRail Then
				cleatPoint.Add(VOffsetVectorZCleat)
			End If

			Dim pCleatHoleCS As New CS3d
			pCleatHoleCS.Matrix3d = SysCS.Matrix3d

			Dim pCleatHoleOrigin As New Point3d
			pCleatHoleOrigin.setFrom(SysCS.Origin)

			pCleatHoleCS.Origin = pCleatHoleOrigin

			' Passing Nothing as the support makes CreateBraceCleat add a second hole instead of a
			' bolt into a support.
			CreateBraceCleat(cleatPoint, pCleatHoleCS, Nothing, drawFarRail, False)
			If shiftAwayFromRail Then
				EndPoint.Add(VOffsetVectorZCleat)
				StartPoint.Add(VOffsetVectorZCleat)
				VOffsetVectorZCleat.Multiply(-1)
				cleatPoint.Add(VOffsetVectorZCleat)
			End If

			BraceBolt.BindingLengthAddition = 5.0

		ElseIf TopFixType = "RailCleatMid" Then

			Dim midCleatPoint As New Point3d

			midCleatPoint.setFrom(EndPoint)

			CreateBraceCleat(midCleatPoint, SysCS, Support, True, False)
			BraceBolt.BindingLengthAddition = 5.0

		ElseIf TopFixType = "RigidFix" Then

			BraceBolt.BindingLengthAddition = Support.getProfType.getGeometricalData(eProfCommonData.PROF_WEB_THICK)

			' One hole, 2 larger than the cleat bolt diameter, is made in the column at the brace
			' bolt position.
			Dim BraceBoltsHoles As Hole = Support.CreateHolePattern(ConstructRole("Hole", eClassType.HoleRole), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, _
												m_DiagonalBraceCleatBoltDia + 2, eBeamEnd.END_, BraceCleatHoleCS)

			BraceBoltsHoles.SetRectangularArrangerInfo(0, 0, 1, 1)
			ResultObjects.Add(BraceBoltsHoles)

		ElseIf TopFixType = "RigidFixPlate" Then

			' A thickness of zero or less skips the plate, its holes and its weld.
			If Me.Item(P_FIXING_PLATE_THICKNESS).Value > 0 Then

				BraceBolt.BindingLengthAddition = Me.Item(P_FIXING_PLATE_THICKNESS).Value

				Dim BracePlate As Plate
				Dim BracePlateRole As Role = ConstructRole("Plate", eClassType.PlateRole)

				Call Common.EnablePlateAttributes(BracePlateRole)

				' The plate length is the column width plus the projection on both sides: 200 + 2
				' × 10 = 220.
				Dim PlateLength As Double = Support.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_WIDTH) + (Me.Item(P_FIXING_PLATE_PROJECTION).Value * 2)
				Dim PlateCS As New CS3d
				Dim PlateCog As New Point3d
				PlateCS.Matrix3d = SysCS.Matrix3d
				PlateCog.setFrom(EndPoint)
				pInnerLine.setFrom(PlateCS.XAxis)
				pInnerLine.Normalize()

				' The plate centre moves from the bolt point back toward the column by that side's
				' X set-out, negative for the left side and positive for the right, and is then
				' projected onto the column's bearing face.
				If LeftOrRight = -1 Then
					pInnerLine.Multiply(m_SettingOutXLeft * LeftOrRight)
				Else
					pInnerLine.Multiply(m_SettingOutXRight * LeftOrRight)
				End If

				PlateCog.Add(pInnerLine)
				PlateCS.Origin = PlateCog

				IntersectionOfAxisAndBody(PlateCS.Origin, PlateCS.ZAxis, Support, PlateCog, eBodyContext.BEARING_SUPPORT)
				PlateCS.Origin = PlateCog
				BracePlate = CreateRectangularPlate(BracePlateRole, Me.Item(P_FIXING_PLATE_WIDTH).Value, PlateLength, Me.Item(P_FIXING_PLATE_THICKNESS).Value, PlateCS)
				ResultObjects.Add(BracePlate)


				Dim BracePlateHoles As Hole = BracePlate.CreateHolePattern(ConstructRole("Hole", eClassType.HoleRole), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, _
													m_DiagonalBraceCleatBoltDia + 2, BraceCleatHoleCS)

				BracePlateHoles.SetRectangularArrangerInfo(0, 0, 1, 1)
				ResultObjects.Add(BracePlateHoles)
				Dim PlateWeld As Weld
				Dim WeldRole As Role = ConstructRole("Weld#2", eClassType.WeldRole, True)
				WeldRole.Attribute(eAttributeCodes.Gap) = 0
				Dim ConElements As AstObjectsArr = ThisJoint.CreateObjectsArray
				ConElements.Add(Support)
				ConElements.Add(BracePlate)

				pInnerLine.Normalize()
				' The weld point moves on by half the column width less the web thickness, 94 for
				' a 200-wide column with a 6 web, and the weld frame takes a quarter turn about Y
				' whose sense depends on the side.
				pInnerLine.Multiply(Support.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_WIDTH) / 2 - Support.getProfType.getGeometricalData(eProfCommonData.PROF_WEB_THICK))
				PlateCog.Add(pInnerLine)
				PlateCS.Origin = PlateCog

				PlateCS.RotateCSAroundY(-PI / 2 * LeftOrRight)

				PlateWeld = ThisJoint.CreateWeld(WeldRole, CType(Me.Item(P_FP_UPPER_WELD_TYPE).Value, eWeldType), _
													   Me.Item(P_FP_UPPER_WELD_THICKNESS).Value, PlateCog, PlateCS)

				'Weld location options
				PlateWeld.ChangeSeamType(eWeldSeam.UPPER, CType(Me.Item(P_FP_UPPER_WELD_TYPE).Value, eWeldType), _
					 CType(Me.Item(P_FP_UPPER_WELD_SURFACE_SHAPE).Value, eWeldSurface), _
					  CType(Me.Item(P_FP_UPPER_WELD_PREPARATION).Value, eWeldSeamExecType), Me.Item(P_FP_UPPER_WELD_THICKNESS).Value, Me.Item(P_FP_LOWER_WELD_DISTANCE).Value)

				PlateWeld.ChangeSeamType(eWeldSeam.LOWER, CType(Me.Item(P_FP_LOWER_WELD_TYPE).Value, eWeldType), _
					 CType(Me.Item(P_FP_LOWER_WELD_SURFACE_SHAPE).Value, eWeldSurface), _
					  CType(Me.Item(P_FP_LOWER_WELD_PREPARATION).Value, eWeldSeamExecType), Me.Item(P_FP_LOWER_WELD_THICKNESS).Value, Me.Item(P_FP_LOWER_WELD_DISTANCE).Value)

				PlateWeld.ChangeWeldInfos(Me.Item(P_FP_WELD_SINGLE_LENGHT).Value, _
					  Me.Item(P_FP_WELD_CONTINUOUS).Value, _
					  Me.Item(P_FP_WELD_TEXT).Value)

				' Any location other than "Shop" gives a site weld.
				If Me.Item(P_FP_WELD_LOCATION).Value = "Shop" Then
					PlateWeld.Connect(ConElements, eAssembleLocation.SHOP_)
				Else
					PlateWeld.Connect(ConElements, eAssembleLocation.SITE_)
				End If

				ResultObjects.Add(PlateWeld)
			End If

		ElseIf TopFixType = "RigidFixCleat" Then
			'Create a rigid fix cleat

			BraceBolt.BindingLengthAddition = 5.0
			Dim SupportProfileHeight As Double
			' Bracket offset by position: "BracketFlush" resets the edge distance to 25,
			' "StandardGaugeLine" sets it to a quarter of the column height (50 for 200),
			' "UserGaugeLine" uses half the height minus the user distance (100 - 25 = 75), and
			' "UserEdge" takes the distance as given; an unlisted value leaves the offset 0.
			Select Case Me.Item(P_BRACKET_POSITION).Value
				Case "BracketFlush"
					Me.Item(P_BRACKET_EDGE_DISTANCE).Value = 25
					bracketOffset = Me.Item(P_BRACKET_EDGE_DISTANCE).Value
				Case "StandardGaugeLine"
					SupportProfileHeight = Support.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_HEIGHT)
					Me.Item(P_BRACKET_EDGE_DISTANCE).Value = (SupportProfileHeight / 4.0)
					bracketOffset = Me.Item(P_BRACKET_EDGE_DISTANCE).Value
				Case "UserGaugeLine"
					SupportProfileHeight = Support.getProfType.getGeometricalData(eProfCommonData.PROF_SECT_HEIGHT)
					bracketOffset = (SupportProfileHeight / 2.0) - Me.Item(P_BRACKET_EDGE_DISTANCE).Value
				Case "UserEdge"
					bracketOffset = Me.Item(P_BRACKET_EDGE_DISTANCE).Value
			End Select

			Dim cleatPt As New Point3d

			' The cleat frame is the bay system turned a quarter turn about Z, in opposite senses
			' for left and right, then half a turn about Y.
			BraceCS.Matrix3d = SysCS.Matrix3d
			BraceCS.Origin = SysCS.Origin
			BraceCS.RotateCSAroundZ(-PI / 2 * LeftOrRight)
			BraceCS.RotateCSAroundY(PI)


			cleatPt.setFrom(EndPoint)

			pInnerLine.setFrom(BraceCS.ZAxis)
			pInnerLine.Normalize()
			' Offset along the cleat Z from the end point is CleatOffset plus bracketOffset minus
			' 25 minus the brace Z offset, so a flush bracket's 25 cancels out.
			pInnerLine.Multiply(CleatOffset + bracketOffset - 25 - m_DiagonalBraceOffset_Z)
			cleatPt.Add(pInnerLine)
			CreateBraceCleat(cleatPt, BraceCS, Support, False, False)

		ElseIf TopFixType = "DoubleBrace" Then

			' Non-restrained cladding with a double-brace section name lacking "DiagTie1" gets
			' holes and a site bolt in the top rail at the brace end.
			If (Me.Item(P_CLADDING_RESTRAINT).Value = "NonRestrained") Then
				If InStr(1, m_DiagonalBraceSectionName, "DiagTie1") < 1 Then

					BraceCS.Matrix3d = SysCS.Matrix3d
					Dim pt As New Point3d
					Dim railPlane As New plane

					pt.setFrom(EndPoint)
					railPlane.CreateFromPointAndNormal(SysCS.Origin, SysCS.ZAxis)
					' The end point is projected onto the rail plane through the bay origin normal
					' to bay Z, then moved along Z by gauge 1 plus half of gauge 2.
					pt.orthoProject(railPlane)

					BraceCS.Origin = pt

					BraceCS.TranslateCS(ConstructVector3d(0.0, 0.0, (m_SideRailGuageLine1 + (m_SideRailGuageLine2 / 2))))

					BraceCS.RotateCSAroundX(-PI / 2)


					' "Square" strut holes come from CreateRectangularHoles; other hole types use
					' a rectangular bolt pattern placed half a gauge over and then moved back.
					If m_StrutRailHoleType = "Square" Then
						Dim HoleRectangleArr As AstObjectsArr = ThisJoint.CreateObjectsArray
						Dim pHoles As AstObjectsArr
						Dim HoleRectangle As IAstObject
						pHoles = CreateRectangularHoles(TopSideRail, BraceCS, m_StrutBoltsDiameter + 2, m_StrutBoltsDiameter + 2, 1, m_StrutNumHoleOnRail_Y, m_StrutHolesPitchAlong, m_SideRailGuageLine2)
						HoleRectangleArr = pHoles
						For Each HoleRectangle In HoleRectangleArr

							ResultObjects.Add(HoleRectangle)
						Next
					Else
						BraceCS.TranslateCS(ConstructVector3d(0.0, (m_SideRailGuageLine2 / 2), 0.0))
						Dim bodyHoles As Hole = TopSideRail.CreateHolePattern(ConstructRole("Not_Visible", eClassType.Base), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, _
													m_StrutBoltsDiameter + 2, eBeamEnd.START_, BraceCS)

						bodyHoles.SetRectangularArrangerInfo(m_StrutHolesPitchAlong, m_SideRailGuageLine2, 1, 1)
						ResultObjects.Add(bodyHoles)
						BraceCS.TranslateCS(ConstructVector3d(0.0, m_SideRailGuageLine2 / (-2.0), 0.0))
					End If

					'Create bolt at second support
					BraceCS.TranslateCS(ConstructVector3d(0.0, m_SideRailGuageLine2 / (-2.0), m_SideRailThickness))

					' The bolt frame was moved half of gauge 2 and by the rail thickness; the bolt
					' is connected to the top rail only, with length 6 plus the rail thickness.
					Dim NonRestrainedBraceBolt As Bolt
					NonRestrainedBraceBolt = ThisJoint.CreateBoltInfinitMid(ConstructRole(CType(Item(P_STRUT_BOLTS_ROLE_NAME).Value & "#2", String), eClassType.Bolt, True), _
													CType(Item(P_STRUT_BOLTS_GRADE).Value, String), Item(P_STRUT_BOLTS_TYPE).Value, _
													0, 0, 1.0, 1.0, m_StrutBoltsDiameter, BraceCS)

					NonRestrainedBraceBolt.BoltSet = Item(P_STRUT_BOLTS_ASSEMBLY).Value
					NonRestrainedBraceBolt.SetHoleTolerance(2, True)

					Dim pBracCollection As AstObjectsArr

					pBracCollection = ThisJoint.CreateObjectsArray
					pBracCollection.Add(TopSideRail)
					NonRestrainedBraceBolt.Connect(pBracCollection, eAssembleLocation.SITE_)

					NonRestrainedBraceBolt.BindingLength = 6.0 + m_SideRailThickness

					ResultObjects.Add(NonRestrainedBraceBolt)
				End If
			End If

		Else
			' Remaining fixing names still keep the end bolt, with the plate projection as its
			' extra length.
			If Not BraceBolt Is Nothing Then
				BraceBolt.BindingLengthAddition = Me.Item(P_FIXING_PLATE_PROJECTION).Value
			End If
		End If
		'Connect the bolt
		If Not BraceBolt Is Nothing Then
			' BraceBolt is Nothing only for "DoubleBrace" ends, which get no end bolt.
			BraceBolt.Connect(BraceCleatHoles, eAssembleLocation.SITE_)
			ResultObjects.Add(BraceBolt)
		End If
		' Reverses the Z offset and the Y shift applied before the member was made; the Y vector
		' is zero unless the end was a rail cleat.
		VOffsetVectorZ.Multiply(-1)
		StartPoint.Add(VOffsetVectorZ)
		EndPoint.Add(VOffsetVectorZ)
		VOffsetVectorY.Multiply(-1)
		EndPoint.Add(VOffsetVectorY)


		' In the build pass the result is True even when a too-shallow brace was replaced by the
		' fixed section pair.
		CreateBrace = bResult

	End Function

	''' <summary>
	''' Creates a short cleat member around BraceTopHolePoint with a brace hole at that point, a
	''' second hole or bolt 42 along the cleat, and notches at both ends. CleatMirrored reverses the
	''' member direction and keeps the sign of the hole offset; a Nothing support gives a plain
	''' second hole, otherwise a site bolt joins the cleat and, unless IsMiddleCleat is set, the
	''' support.
	''' </summary>
	Private Sub CreateBraceCleat(ByVal BraceTopHolePoint As Point3d, _
									  ByVal CS As CS3d, ByRef Support As StraightBeam, _
									  ByVal CleatMirrored As Boolean, _
									  Optional ByVal IsMiddleCleat As Boolean = False)

		Dim pWall As StraightBeam
		Dim pWallCS As New CS3d
		Dim pWallStart As New Point3d
		Dim pWallEnd As New Point3d
		Dim pWallOffsetVector As New Vector3d

		pWallCS.Matrix3d = CS.Matrix3d
		pWallCS.Origin = BraceTopHolePoint
		pWallCS.RotateCSAroundX(PI / 2)




		' The member runs from 25 ahead of the point to 25 behind it along the cleat X, 50 long,
		' with both ends moved 42 against the cleat Z.
		pWallOffsetVector.setFrom(pWallCS.XAxis) 'offset 25mm from web top, on the base
		pWallOffsetVector.Normalize()
		pWallOffsetVector.Multiply(25.0)
		pWallStart.setFrom(BraceTopHolePoint)
		pWallStart.Add(pWallOffsetVector)

		pWallEnd.setFrom(pWallStart)

		pWallOffsetVector.Normalize()
		pWallOffsetVector.Multiply(-50.0)
		pWallEnd.Add(pWallOffsetVector)

		'Add web thickness offset
		pWallOffsetVector.setFrom(pWallCS.ZAxis)
		pWallOffsetVector.Normalize()
		pWallOffsetVector.Multiply(-42.0)
		pWallStart.Add(pWallOffsetVector)
		pWallEnd.Add(pWallOffsetVector)

		' Mirrored cleats run from end to start; their role names end in the level and 1, the
		' others in the level and 2.
		If CleatMirrored Then
			m_FixingBracketsRole = ConstructRole(Me.Item(P_FIXING_BRACKET_ROLE_NAME).Value & "#2" & m_LevelCount & 1, eClassType.BeamRole)
			Call Common.EnableBeamAttributes(m_FixingBracketsRole)

			pWall = ThisJoint.CreateStraightBeam(m_DiagonalBraceCleatTypeNameText, m_DiagonalBraceCleatSectionName, m_FixingBracketsRole, pWallEnd, pWallStart, pWallCS)
		Else
			m_FixingBracketsRole = ConstructRole(Me.Item(P_FIXING_BRACKET_ROLE_NAME).Value & "#2" & m_LevelCount & 2, eClassType.BeamRole)
			Call Common.EnableBeamAttributes(m_FixingBracketsRole)


			pWall = ThisJoint.CreateStraightBeam(m_DiagonalBraceCleatTypeNameText, m_DiagonalBraceCleatSectionName, m_FixingBracketsRole, pWallStart, pWallEnd, pWallCS)
		End If

		pWall.Material = Me.Item(P_FIXING_BRACKET_MATERIAL).Value
		pWall.Coating = Me.Item(P_FIXING_BRACKET_COATING).Value
		pWall.Denotation = Me.Item(P_FIXING_BRACKET_NAME).Value
		pWall.ItemNumber = Me.Item(P_FIXING_BRACKET_COMMODITY).Value
		pWall.IsMainPart = True
		pWall.MainPartPrefix = Me.Item(P_FIXING_BRACKET_PREFIX).Value
		pWall.SetBeamRefAxis(eProfRefAxis.PROF_TRUSS_REFAXIS)

		'Add the brace cleat to the results
		ResultObjects.Add(pWall)

		' The hole frame is turned back and placed at the brace point, so the first hole lines up
		' with the brace bolt.
		pWallCS.RotateCSAroundX(-PI / 2)
		pWallCS.Origin = BraceTopHolePoint

		Dim Hole As Hole
		Hole = pWall.CreateHolePattern(ConstructRole("Hole", eClassType.HoleRole), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, _
													m_DiagonalBraceCleatBoltDia + 2, eBeamEnd.END_, pWallCS)
		Hole.SetRectangularArrangerInfo(0, 0, 1, 1)
		ResultObjects.Add(Hole)

		Dim pNewPoint As New Point3d
		pNewPoint.setFrom(pWallCS.Origin)
		pWallOffsetVector.setFrom(pWallCS.YAxis)
		pWallOffsetVector.Normalize()
		pWallOffsetVector.Multiply(42.0)
		pNewPoint.Add(pWallOffsetVector)
		pWallOffsetVector.setFrom(pWallCS.ZAxis)
		pWallOffsetVector.Normalize()
		' The second hole sits 42 along Y and the rail-cleat Z offset along Z; non-mirrored cleats
		' use the absolute value, so -15 becomes 15.
		If CleatMirrored Then
			pWallOffsetVector.Multiply(m_DiagonalBraceOffset_Z_RailCleat)
		Else
			pWallOffsetVector.Multiply(Abs(m_DiagonalBraceOffset_Z_RailCleat))
		End If

		pNewPoint.Add(pWallOffsetVector)

		pWallCS.Origin = pNewPoint
		pWallCS.RotateCSAroundX(-PI / 2)


		If Support Is Nothing Then
			Hole = pWall.CreateHolePattern(ConstructRole("Hole", eClassType.HoleRole), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, _
													   m_DiagonalBraceCleatBoltDia + 2, eBeamEnd.END_, pWallCS)
			Hole.SetRectangularArrangerInfo(0, 0, 1, 1)
			ResultObjects.Add(Hole)
		Else
			pWallCS.RotateCSAroundY(PI)

			Dim ConElements As AstObjectsArr = ThisJoint.CreateObjectsArray

			Dim DiagBraceBolts As Bolt
			DiagBraceBolts = ThisJoint.CreateBoltInfinitMid(m_DiagonalBraceBoltsRole, Me.Item(P_DB_FIXING_BOLTS_GRADE).Value, Me.Item(P_DB_FIXING_BOLTS_TYPE).Value, _
															0, 0, 1.0, 1.0, m_DiagonalBraceCleatBoltDia, pWallCS)
			DiagBraceBolts.SetHoleTolerance(2.0, True)
			DiagBraceBolts.BoltSet = Me.Item(P_DB_FIXING_BOLTS_ASSEMBLY).Value

			ConElements.Add(pWall)
			If IsMiddleCleat Then
				DiagBraceBolts.Connect(ConElements, eAssembleLocation.SITE_)
				DiagBraceBolts.BindingLengthAddition = m_SideRailThickness
			Else
				ConElements.Add(Support)
				DiagBraceBolts.Connect(ConElements, eAssembleLocation.SITE_)
			End If
			ResultObjects.Add(DiagBraceBolts)
		End If

		' The notch outline is given in the cleat's mid frame and transformed to world for the
		' start notch; it is taken back to local, the frame is turned half a turn about Z, and the
		' same outline is applied at the end, mirroring it.
		pWallCS = pWall.getSysCSMid


		'coping - simple notch
		Dim SimpleNotchCurve As New AugPolygon3d

		SimpleNotchCurve.AppendVertex(ConstructPoint3d(17.5, 0.0, 0.0))
		SimpleNotchCurve.AppendVertex(ConstructPoint3d(17.5, 0.0, 7.0))
		SimpleNotchCurve.AppendVertex(ConstructPoint3d(25.0, 0.0, 24.0))
		SimpleNotchCurve.AppendVertex(ConstructPoint3d(30.0, 0.0, -5.0))
		SimpleNotchCurve.TransformBy(pWallCS.Matrix3d)

		ResultObjects.Add(pWall.addBeamMultiContourNotch(ConstructRole("Not_Visible", eClassType.MultiContourNotch), eBeamEnd.START_, SimpleNotchCurve))
		SimpleNotchCurve.TransformBy(pWallCS.Matrix3d.Inverse)

		pWallCS.RotateCSAroundZ(PI)

		SimpleNotchCurve.TransformBy(pWallCS.Matrix3d)

		ResultObjects.Add(pWall.addBeamMultiContourNotch(ConstructRole("Not_Visible", eClassType.MultiContourNotch), eBeamEnd.END_, SimpleNotchCurve))

	End Sub

	''' <summary>
	''' Adds a site bolt through the bottom rail at BoltCS after a quarter turn about X, with length
	''' 6 plus the rail thickness, and matching holes: rectangular holes half a gauge over for the
	''' "Square" hole type, otherwise a bolt hole pattern one full gauge over, spaced by the strut
	''' pitch and gauge 2.
	''' </summary>
	Private Sub CreateFourHoles(ByVal BoltCS As CS3d, ByRef BottomRail As StraightBeam)
		Dim CleatBolt As Bolt

		BoltCS.RotateCSAroundX(-PI / 2)

		Dim TempVector As New Vector3d
		CleatBolt = ThisJoint.CreateBoltInfinitMid(ConstructRole(CType(Item(P_STRUT_BOLTS_ROLE_NAME).Value & "#2", String), _
														   eClassType.Bolt, True), _
														   CType(Item(P_STRUT_BOLTS_GRADE).Value, String), Item(P_STRUT_BOLTS_TYPE).Value, _
														   0, 0, 1.0, 1.0, m_StrutBoltsDiameter, BoltCS)
		CleatBolt.BoltSet = Item(P_STRUT_BOLTS_ASSEMBLY).Value
		CleatBolt.SetHoleTolerance(2, True)

		Dim pBracCollection As AstObjectsArr
		pBracCollection = ThisJoint.CreateObjectsArray
		pBracCollection.Add(BottomRail)
		CleatBolt.Connect(pBracCollection, eAssembleLocation.SITE_)
		CleatBolt.BindingLength = 6.0 + m_SideRailThickness

		ResultObjects.Add(CleatBolt)
		If m_StrutRailHoleType = "Square" Then
			BoltCS.TranslateCS(ConstructVector3d(0.0, m_SideRailGuageLine2 / 2.0, 0.0))

			Dim HoleArr As AstObjectsArr
			HoleArr = ThisJoint.CreateObjectsArray
			Dim pHoles As AstObjectsArr
			Dim HoleRectangle As IAstObject
			pHoles = CreateRectangularHoles(BottomRail, BoltCS, _
																 m_StrutBoltsDiameter + 2, m_StrutBoltsDiameter + 2, _
																 1, m_StrutNumHoleOnRail_Y, _
																 m_StrutHolesPitchAlong, m_SideRailGuageLine2)
			HoleArr = pHoles
			For Each HoleRectangle In HoleArr
				ResultObjects.Add(HoleRectangle)
			Next
		Else


			BoltCS.TranslateCS(ConstructVector3d(0.0, m_SideRailGuageLine2 / 1.0, 0.0))

			Dim bodyHoles As Hole = BottomRail.CreateHolePattern(ConstructRole("Not_Visible", eClassType.Base), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, _
										m_StrutBoltsDiameter + 2, eBeamEnd.START_, BoltCS)

			bodyHoles.SetRectangularArrangerInfo(m_StrutHolesPitchAlong, m_SideRailGuageLine2, 1, 1)
			ResultObjects.Add(bodyHoles)
		End If

	End Sub
	''' <summary>
	''' Overridable hook so derived rules can change rail validation; this version passes straight
	''' to the shared cold-rolled member check, with the exists column chosen by the caller.
	''' </summary>
	Protected Overridable Sub SideRailsValidation(ByVal Members As AstObjectsArr, ByRef MembersTable As OdbcTable, ByVal ManufacturerName As String, ByVal MemberExistColumnNumber As Integer)
		Common.ColdRolledMebersValidation(Members, MembersTable, ManufacturerName, MemberExistColumnNumber)
	End Sub
	Private Function GetColdRolledMemberThickness(ByVal Member As StraightBeam) As Double

		Dim pRAccessoriesTable As New OdbcTable

	End Function
	''' <summary>
	''' Returns True when the member's section class and section name together with ManufacturerName
	''' match a table row with 1 in ExistColumn; a failed search gives False.
	''' </summary>
	Private Function ColdRolledMemberValidation(ByVal ColdRolledMember As StraightBeam, ByVal ExistColumn As Integer) As Boolean
		Dim pProfileType As IProfType = ColdRolledMember.getProfType

		Dim bResult As Boolean

		Dim strDummy As String = ""
		Dim sectionCode As String = ""
		Dim sectionClass As String

		pProfileType.getSectionClass(strDummy, sectionCode, sectionClass)
		Dim sectionType As String = ColdRolledMember.getProfType.getSectionName


		Dim HMembersTable As New OdbcTable
		HMembersTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories")
		HMembersTable.AddSearchCriteria(1, sectionClass)
		HMembersTable.AddSearchCriteria(2, sectionType)
		HMembersTable.AddSearchCriteria(3, ManufacturerName)
		HMembersTable.AddSearchCriteria(ExistColumn, 1)

		If HMembersTable.Search < 0 Then
			bResult = False
		Else
			bResult = True
		End If

		Return bResult

	End Function
	''' <summary>
	''' Reorders Members by the global z of each rail's mid-point, lowest first, using an exchange
	''' sort over parallel height and rail arrays, then replaces Members with a new array in that
	''' order.
	''' </summary>
	Private Sub SortingRails(ByRef Members As AstObjectsArr)
		Dim SortedRails As StraightBeam()
		ReDim SortedRails(Members.Count - 1)
		Dim Heights As Double()
		ReDim Heights(Members.Count - 1)

		'Create global xy plane for vertical comparison
		Dim GlobalXYPlane As New plane
		GlobalXYPlane.CreateFromPointAndNormal(ConstructPoint3d(0.0, 0.0, 0.0), ConstructVector3d(0.0, 0.0, 1.0))

		'Extract vertical position of each rail's centre and fill the relative arrays
		Dim RailMidPoint As Point3d = New Point3d
		Dim Counter As Integer
		For Counter = 0 To Members.Count - 1
			RailMidPoint = Members(Counter).getSysCSMid.Origin
			Heights(Counter) = RailMidPoint.z
			SortedRails(Counter) = CType(Members(Counter), StraightBeam)
		Next Counter

		'Sort rail elevations and members depending on vertical positions
		Dim Counter1 As Integer
		Dim Scrap As StraightBeam
		For Counter = 0 To Members.Count - 2
			For Counter1 = Counter + 1 To Members.Count - 1
				If Heights(Counter) > Heights(Counter1) Then

					' Swaps the two heights by sum and difference without a temporary: 5 and 3
					' give 8 in the first slot, then 5 in the second, then 3 in the first.
					Heights(Counter) = Heights(Counter) + Heights(Counter1)
					Heights(Counter1) = Heights(Counter) - Heights(Counter1)
					Heights(Counter) = Heights(Counter) - Heights(Counter1)

					Scrap = SortedRails(Counter)
					SortedRails(Counter) = SortedRails(Counter1)
					SortedRails(Counter1) = Scrap
				End If
			Next Counter1
		Next Counter
		Members = ThisJoint.CreateObjectsArray
		For Counter = 0 To SortedRails.Length - 1
			Members.Add(SortedRails(Counter))
		Next Counter
	End Sub
End Class
