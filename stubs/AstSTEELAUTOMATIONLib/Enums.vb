' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: the enumerations the
' rules pass to it. The code spells one idea in several ways, so several names share a value.
Namespace AstSTEELAUTOMATIONLib

    Public Enum eClassType
        kNoClass = 0
        kClassDefaultType = 1
        Base = 2
        EC_VOID = 3
        MultiContourNotch = 4
        kBeamStraightClass = 10
        EC_BEAM = 10
        eStraightBeamType = 10
        BeamRole = 10
        kAstBolt = 20
        eBoltType = 20
        BoltRole = 20
        Bolt = 20
        kWeldPointClass = 30
        eWeldType = 30
        WeldRole = 30
        eSpecialPartType = 40
        HoleRole = 50
        PlateRole = 60
    End Enum

    ''' <summary>
    ''' Start is 0 and end is 1 here and in BeamEnd, so the two convert into each other.
    ''' </summary>
    Public Enum eBeamEnd
        kBeamStart = 0
        kStart = 0
        eStartEnd = 0
        START_ = 0
        kBeamEnd = 1
        kEnd = 1
        eEndEnd = 1
        END_ = 1
        AST_BEAM_END = 1
        eBeamEnd_E = 1
    End Enum

    Public Enum BeamEnd
        BeamStart = 0
        kBeamEnd = 1
    End Enum

    ''' <summary>
    ''' 0 to 8 are the points of the section's bounding box, row by row from the upper left, so
    ''' that 3 is the middle of the left side.
    ''' </summary>
    Public Enum eProfRefAxis
        kUpperLeft = 0
        kMidLeft = 3
        kAxisPrincipal = 4
        PROF_CGWITHCUT = 4
        PROF_TRUSS_REFAXIS = 4
        kLowerRight = 8
        BottomFlangeTipSurface = 7
        kSysSys = 9
        AST_PROFREF_MasterPoint = 9
    End Enum

    ''' <summary>
    ''' A profile's depth is its extent along the beam's Z axis and its width along Y. The
    ''' section names measure the other way round: the section width runs along Z, the height
    ''' along Y.
    ''' </summary>
    Public Enum eProfCommonData
        AST_ProfTypeData_Eps
        cdProfileDepth
        PROF_SECT_WIDTH = cdProfileDepth
        kWidth
        PROF_SECT_HEIGHT = kWidth
        cdFlangeWidth
        PROF_WEB_THICK
    End Enum

    Public Enum eAttributeCodes
        AST_ATTRIBUTE_REDRILL_HOLE = 0
        AST_ATTRIBUTE_REDRILL_NOTCH = 1
        AST_ATTRIBUTE_REDRILL_GEN = 2
        AST_ATTRIBUTE_REDRILL_BEO = 3
        AST_ATTRIBUTE_REDRILL_ATTCAP = 4
        AST_ATTRIBUTE_REDRILL_WELD = 5
        AST_ATTRIBUTE_REDRILL_MASTER = 6
        AST_ATTRIBUTE_REDRILL_GENROLL = 7
        AST_ATTRIBUTE_REDRILL_CUT = 8
        AST_ATTRIBUTE_REDRILL_DIM = 18
        AST_ATTRIBUTE_REDRILL_RIVET = 19
        AST_ATTRIBUTE_REDRILL_LIP = 20
        AST_ATTRIBUTE_REDRILL_CLEVIS = 21
        AST_ATTRIBUTE_REDRILL_TOC = 22
        AST_ATTRIBUTE_REDRILL_T = 25
        AST_ATTRIBUTE_REDRILL_TAPER = 26
        AST_ATTRIBUTE_REDRILL_SLOT = 27
        AST_ATTRIBUTE_REDRILL_STRAIGHT = 28
        AST_ATTRIBUTE_REDRILL_GENSHEAR = 29
        AST_ATTRIBUTE_REDRILL_GENDUMMYSHEAR = 30
        AST_ATTRIBUTE_ROLL_TWIST = 31
        AST_ATTRIBUTE_REDRILL_GENCONT = 32
        AST_ATTRIBUTE_REDRILL_XPX_XMX = 40
        AST_ATTRIBUTE_REDRILL_XPX_YMX
        AST_ATTRIBUTE_REDRILL_XPX_YPX
        AST_ATTRIBUTE_REDRILL_XPX_ZPX
        AST_ATTRIBUTE_REDRILL_XPX_ZMX
        AST_ATTRIBUTE_REDRILL_YPY_X
        AST_ATTRIBUTE_REDRILL_YPY_Y
        AST_ATTRIBUTE_REDRILL_YPY_Z
        AST_ATTRIBUTE_REDRILL_YPY_SELF_INSIDE
        AST_ATTRIBUTE_REDRILL_YPY_TGT_INSIDE
        AST_ATTRIBUTE_REDRILL_YPY_SELF_OUTSIDE
        AST_ATTRIBUTE_REDRILL_YPY_TGT_OUTSIDE
        AST_ATTRIBUTE_REDRILL_ZPZ_X
        AST_ATTRIBUTE_REDRILL_ZPZ_Y
        AST_ATTRIBUTE_REDRILL_ZPZ_Z
        WeldPreparation = 60
        WeldContinuity
        WeldType
        Gap
    End Enum

    Public Enum eBodyContext
        kNormalBody = 0
        BEARING_SUPPORT = 1
    End Enum

    Public Enum eHoleType
        BOLT_ = 0
        kRoundHole = 0
        kRectangular = 1
    End Enum

    Public Enum ePatternArranger
        RECTANGULAR = 0
        kRectangular = 0
        kRectangularArranger = 0
    End Enum

    Public Enum eWeldType
        kFillet = 9
    End Enum

    Public Enum eWeldSeam
        UPPER = 0
        LOWER = 1
    End Enum

    Public Enum eWeldSurface
        kWeldSurfaceNone = 0
    End Enum

    Public Enum eWeldSeamExecType
        kWeldSeamExecNone = 0
    End Enum

    Public Enum eAssembleLocation
        SITE_ = 0
        SHOP_ = 1
        kInShop = 1
    End Enum

    Public Enum eRuleExportDataType
        eRuleExportDataTypeTable
        kExportSubactionDefaultTable
        eComboListTableExportData
        eRuleExportDataTypeString
        kExportRuleName
        eRuleEnum
        eRuleUProperty
        eRuleErrMsg
        eImage
    End Enum
End Namespace
