Imports ASBaseLibrary
Imports DSCGEOMCOMLib
Imports AstSTEELAUTOMATIONLib
Imports DSCODBCCOMLib
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Common

    ''' <summary>
    ''' Function to normalise a vector.
    ''' </summary>
    ''' <param name="Vector">A (Vector3d) with the vector to normalise</param>
    ''' <returns>Returns the normalised (Vector3d)</returns>
    ''' <remarks></remarks>
    Friend Shared Function Normalise(ByVal Vector As DSCGEOMCOMLib.Vector3d) As DSCGEOMCOMLib.Vector3d
        ' Normalize is called on a new vector filled from the input, so it is not the input object
        ' that gets normalised.
        Dim ResultVector As New DSCGEOMCOMLib.Vector3dClass
        ResultVector.setFrom(Vector)
        ResultVector.Normalize()

        Return ResultVector
    End Function

    ''' <summary>
    ''' Throws a COMException with code 999999 if anything fails. Members must hold at least one
    ''' beam. The first beam is the reference that every member is compared with, so the loop below
    ''' also checks it against itself.
    ''' </summary>
    Public Shared Sub ColdRolledMebersValidation(ByVal Members As AstSTEELAUTOMATIONLib.AstObjectsArr, ByRef MembersTable As DSCODBCCOMLib.OdbcTable, ByVal ManufacturerName As String, ByVal MemberExistColumnNumber As Integer)

        '*************************************************************************'
        '* This Function performs a validation of the MEMBERS which the macro
        '* is about to work on and generates an error string in case something
        '* goes wrong - in practice it checks all macro members have common
        '* cross sections and orientation. The updated version of this function
        '* works for LanriLor and LanriLor ANTI-SAG macros reading the profile data
        '* from an ODBC-compliant database.
        '* Params:    Member array (AstObjectsArr)
        '*            ODBC data table (OdbcTable)
        '*            Name of the manufacturer, for ODBC search criteria (String)
        '*            Column number of the "member exists" flag (Integer)
        '*************************************************************************'

        Dim strValidation As String = ""
        ' Prefix for the epsilon, axis and plane messages only. Section mismatches use message
        ' 83550 alone, formatted with the offending section name.
        Dim strMemberError As String = GeneralHelpers.DatabaseUtilities.GetGUIString(83566) & Environment.NewLine

        Dim vKey
        Dim strSectionName, strSectionClass As String
        Dim ReferenceBeam As StraightBeam = Members(0)

        ' profiles objects
        Dim ReferenceProfile As AstSTEELAUTOMATIONLib.IProfType = ReferenceBeam.getProfType
        ' section characteristics
        Dim iRefEpsilon As Single
        Dim strRefManificturer As String = ""
        Dim strManificturer As String = ""


        ' ------------------------------------------------
        ' get common members data
        ' ------------------------------------------------

        ReferenceProfile.getSectionClass(strRefManificturer, strManificturer, strSectionClass)
        ' Only the reference beam's section is looked up in the table. The other members are
        ' checked only by section class, not by name or database entry.
        strSectionName = ReferenceBeam.getProfType.getSectionName

        ' Columns 1 to 3 are matched on section class, section name and manufacturer. The caller's
        ' column must also hold 1, so rows not flagged as existing are never accepted.
        MembersTable.AddSearchCriteria(1, strSectionClass)
        MembersTable.AddSearchCriteria(2, strSectionName)
        MembersTable.AddSearchCriteria(3, ManufacturerName)
        MembersTable.AddSearchCriteria(MemberExistColumnNumber, 1)

        ' A negative key means no matching row. Then only the section message is built and no
        ' member is compared.
        vKey = MembersTable.Search

        If vKey < 0 Then

            strValidation = String.Format(GeneralHelpers.DatabaseUtilities.GetGUIString(83550), ReferenceBeam.getProfType.getSectionName)

        Else

            ' Leaves the caller's table positioned on the matched row.
            MembersTable.SetCurrentKey(vKey)

            ' axis systems
            Dim SecSys_Tmp As New DSCGEOMCOMLib.CS3d
            Dim SecSys_Ref As New DSCGEOMCOMLib.CS3d
            Dim RefBeamProfile As AstSTEELAUTOMATIONLib.IProfType = ReferenceBeam.getProfType

            ' origin of the cross-section
            SecSys_Ref.Origin = GeometryHelpers.CrossSectionCentre(ReferenceBeam, AstSTEELAUTOMATIONLib.eBeamEnd.AST_BEAM_END)

            ' cross section 3d system
            Dim BeamCS As New DSCGEOMCOMLib.CS3d
            BeamCS = ReferenceBeam.getSysCSStart
            ' Applied the same way to the reference and to every member, so their coordinate
            ' systems are built alike before comparing.
            GeometryHelpers.SetMirrCS(ReferenceBeam, BeamCS)
            SecSys_Ref.Matrix3d = BeamCS.Matrix3d

            ' reference plane through the reference origin
            Dim ReferencePlane As New DSCGEOMCOMLib.plane
            Dim NormalVector As New DSCGEOMCOMLib.Vector3d
            NormalVector.setFrom(SecSys_Ref.ZAxis)
            NormalVector.Normalize()
            ' Plane through the reference section centre, normal to its Z axis. Every member's
            ' section centre must lie on it within IsPointOnPlane's tolerance.
            ReferencePlane.CreateFromPointAndNormal(SecSys_Ref.Origin, NormalVector)
            ' Epsilon must match this value exactly for every member. No tolerance is applied.
            iRefEpsilon = RefBeamProfile.getGeometricalData(eProfCommonData.AST_ProfTypeData_Eps)

            ' loop through the common member collections and compare with the reference bar.
            For Each ThisBar As StraightBeam In Members

                Dim ThisProfile As AstSTEELAUTOMATIONLib.IProfType = ThisBar.getProfType
                Dim strNewSection As String

                ' origin of the cross-section
                SecSys_Tmp.Origin = GeometryHelpers.CrossSectionCentre(ThisBar, AstSTEELAUTOMATIONLib.eBeamEnd.AST_BEAM_END)

                ' cross section 3d system
                BeamCS = ThisBar.getSysCSStart
                GeometryHelpers.SetMirrCS(ThisBar, BeamCS)
                SecSys_Tmp.Matrix3d = BeamCS.Matrix3d

                ' Both strings are reset before each call. Only the third output, the section
                ' class, is compared.
                strManificturer = ""
                strRefManificturer = ""
                ThisProfile.getSectionClass(strManificturer, strRefManificturer, strNewSection)

                ' check section class
                If strSectionClass <> strNewSection Then
                    ' Different classes pass only if both are this manufacturer's Zeta or C
                    ' section class. For a manufacturer named "M", "M Zeta Sections" mixed with "M
                    ' C Section" is accepted; any other mismatch fails.
                    If strSectionClass = ManufacturerName & " Zeta Sections" OrElse strSectionClass = ManufacturerName & " C Section" Then
                        If strNewSection = ManufacturerName & " Zeta Sections" OrElse strNewSection = ManufacturerName & " C Section" Then
                            ' This is the nomal case....
                        Else
                            strValidation = String.Format(GeneralHelpers.DatabaseUtilities.GetGUIString(83550), ThisProfile.getSectionName)
                            Exit For
                        End If
                    Else
                        strValidation = String.Format(GeneralHelpers.DatabaseUtilities.GetGUIString(83550), ThisProfile.getSectionName)
                        Exit For
                    End If
                End If

                ' check epsilon 
                If iRefEpsilon <> ThisProfile.getGeometricalData(eProfCommonData.AST_ProfTypeData_Eps) Then
                    ' The loop stops at the first failure, so only one problem is reported even if
                    ' several members differ.
                    strValidation = strMemberError & GeneralHelpers.DatabaseUtilities.GetGUIString(83551)
                    Exit For
                End If

                ' check X-axis Parallelism 
                If Not SecSys_Ref.XAxis.IsParallelWith(SecSys_Tmp.XAxis) Then
                    ' X axes only need to be parallel and may point either way. Z axes, checked
                    ' next, must also point the same way.
                    strValidation = strMemberError & GeneralHelpers.DatabaseUtilities.GetGUIString(83553)
                    Exit For
                End If

                ' check Z-axis Codirectionality
                If Not SecSys_Ref.ZAxis.IsCodirectionalWith(SecSys_Tmp.ZAxis) Then
                    strValidation = strMemberError & GeneralHelpers.DatabaseUtilities.GetGUIString(83552)
                    Exit For
                End If

                ' check Origin on Plane
                If Not IsPointOnPlane(SecSys_Tmp.Origin, ReferencePlane) Then
                    strValidation = strMemberError & GeneralHelpers.DatabaseUtilities.GetGUIString(83554)
                    Exit For
                End If

            Next

        End If

        If strValidation.Length > 0 Then
            ' An empty string means every member passed. The message goes to the caller as the
            ' exception text.
            Throw New COMException(strValidation, 999999)
        End If
    End Sub

    ''' <summary>
    ''' A point counts as on the plane when its orthogonal projection moves it by less than 0.5
    ''' along each of x, y and z.
    ''' </summary>
    Private Shared Function IsPointOnPlane(ByVal ReferencePoint As DSCGEOMCOMLib.Point3d, ByVal SourcePlane As DSCGEOMCOMLib.plane) As Boolean

        '*************************************************************************'
        ' This function gets as input a point and a DSC plane and checks if
        ' the projection of the point is coincident with the point itself,
        ' i.e. if the point lays on the plane. It returns true if the point
        ' and its orthogonal projection on the plane are coincident, False otherwise.
        ' Params:    Point to be checked (DSCGEOMCOMLib.Point3d)
        '            Plane used for projection (DSCGEOMCOMLib.plane)
        '*************************************************************************'
        ' orthoproject a point on a plane

        ' store input point
        Dim OriginalPoint As New DSCGEOMCOMLib.Point3d
        OriginalPoint.setFrom(ReferencePoint)

        ' convert Origin to coplanar point
        OriginalPoint.orthoProject(SourcePlane)

        ' compare with an arbitrary tolerance = 0.5
        Dim dDelta As Single = 0.5
        ' The test is per axis, with strict less-than. A point 0.4 off an axis-aligned plane
        ' passes and one 0.5 off fails. With a diagonal normal, about 0.5 × √3 ≈ 0.87 of true
        ' distance can still pass.
        If (Math.Abs(OriginalPoint.x - ReferencePoint.x) < dDelta) _
            AndAlso (Math.Abs(OriginalPoint.y - ReferencePoint.y) < dDelta) _
            AndAlso (Math.Abs(OriginalPoint.z - ReferencePoint.z) < dDelta) Then
            IsPointOnPlane = True
        Else
            IsPointOnPlane = False
        End If

    End Function

    ''' <summary>
    ''' Adds a contour notch and a shortening at one end of the sag bar. Both features go into
    ''' ResultObjects.
    ''' </summary>
    Friend Shared Sub CreateSagBagBarEndDetail(ByRef SagBar As AstSTEELAUTOMATIONLib.StraightBeam, ByVal SagBarEnd As AstSTEELAUTOMATIONLib.BeamEnd, ByRef ResultObjects As AstSTEELAUTOMATIONLib.AstObjectsArr)

        ' Create all the required features to allow the bar to fit the following cases:
        '   1. Most Eaves connections (standard side wall, standard gable, standard gable with gap subsidy bracket, sidewall with knee brace )
        '   2. Jambs
        '   3. Secondary bars in Side walls.
        '   4. Some special cases in TELROZA Reversed installation. 

        ' While creating the features also the lentghs are corrected.

        '************************************************************************'
        ' Params:     (ByRef)Bar  (AstSTEELAUTOMATIONLib.StraightBeam)
        '             Bar end (BeamEnd)
        '             Macro Result Collection (AstObjectsArr)
        ' Return:     None
        '************************************************************************'

        ' Create local cs from sagbar and into which all the geometry is created.
        ' Relative to the beam's CS start Negative X is always outwards from the end of the beam
        Dim AntiSagCS As New DSCGEOMCOMLib.CS3d
        ' Rotating the start CS half a turn about Y flips its X and Z. This gives the start end
        ' the same outward-negative-X convention as the end CS.
        If SagBarEnd = AstSTEELAUTOMATIONLib.BeamEnd.BeamStart Then
            AntiSagCS = SagBar.getSysCSStart()
            ' For the start end, swap the cs origin from the beam start to the end using the x & y directions
            AntiSagCS.RotateCSAroundY(Math.PI)
        Else
            AntiSagCS = SagBar.getSysCSEnd()
        End If
        GeometryHelpers.SetMirrCS(SagBar, AntiSagCS)
        ' Move the cs origin -32 mm in its X direction (ie. 32mm away from the sagbar end)
        AntiSagCS.TranslateCS(ConstructionHelpers.ConstructVector3d(-32, 0, 0))

        ' Move the origin back to the sagbar centre line from the predrilled holes in the telroza purlins.
        Dim SagBarPoint As New DSCGEOMCOMLib.Point3d
        Dim SagBarVector As New DSCGEOMCOMLib.Vector3d
        Dim SagBarPlane As New DSCGEOMCOMLib.plane
        ' Only the master point is used, as an output of the reference-axis call. Projecting along
        ' the CS Y axis onto a plane through it moves the origin onto the bar's centre line
        ' without changing its X or Z.
        SagBarPoint.setFrom(SagBar.BeamRefAxis(eProfRefAxis.AST_PROFREF_MasterPoint, SagBarVector))
        SagBarPlane.CreateFromPointAndNormal(SagBarPoint, AntiSagCS.YAxis)
        SagBarPoint.setFrom(AntiSagCS.Origin)
        SagBarPoint.orthoProject(SagBarPlane)
        AntiSagCS.Origin = SagBarPoint

        ' Create a polygon that encompasses all the anti sag resource on the sagbar's anti sagbar's end relative to the
        ' anti sagbar cs
        Dim AntiSagPlate As New DSCGEOMCOMLib.AugPolygon3d

        ' Outline in the local CS, in the same units as the 32 offset. It is traversed in this
        ' order and closes back to the first vertex. It runs from x = -10 to 55.5 and y = -10 to
        ' 32, so it also covers material past the end.
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(55.5, -10, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(55.5, 2, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(47.5, 2, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(47.5, 0, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(15.5, 0, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(15.5, 2, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(10.5, 2, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(10.5, 0, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(1.5, 0, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(1.5, 4, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(0, 4, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(0, 7, 0))
        ' Math.PI / 4 / 5 is 9°, and tan is about 0.1584. This vertex sits at x ≈ 30.25 − 0.71 =
        ' 29.54 at y = 11.5, so the left edge leans 9° outward from the slot at y = 7.
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(30.25 - (Math.Tan(Math.PI / 4 / 5)) * 4.5, 11.5, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(30.25, 7, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(33.75, 7, 0))
        ' Same 9° slope on the right edge: x ≈ 33.75 + 25 × 0.1584 ≈ 37.71 at y = 32. The gap
        ' widens from 3.5 at y = 7.
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(33.75 + (Math.Tan(Math.PI / 4 / 5)) * 25, 32, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(-10, 32, 0))
        AntiSagPlate.AppendVertex(ConstructionHelpers.ConstructPoint3d(-10, -10, 0))

        ' Transform the polygon relative so the anti sagbar cs but add to the basic cs for use in the macro.
        AntiSagPlate.transformBy(AntiSagCS.Matrix3d)

        ' The notch uses the outline already moved into model space, so the translation and
        ' projection above must come first.
        ResultObjects.Add(SagBar.addBeamMultiContourNotch(ConstructionHelpers.ConstructRole("Not_Visible", AstSTEELAUTOMATIONLib.eClassType.EC_VOID, False), SagBarEnd, AntiSagPlate))

        ' sagbar shortening to the anti-sag beam - angle bar...
        SagBarPlane.CreateFromPointAndNormal(AntiSagCS.Origin, AntiSagCS.XAxis)
        ' SagBarPlane is reused here. It is rebuilt through the shifted origin, normal to the CS X
        ' axis, so the bar is cut at that point after the notch is added.
        ResultObjects.Add(SagBar.addBeamShortening(SagBarEnd, SagBarPlane))


    End Sub

    ''' <summary>
    ''' Switches every listed fabrication attribute on (value 1). Only roles of class EC_BEAM are
    ''' changed.
    ''' </summary>
    Friend Shared Sub EnableBeamAttributes(ByRef BeamRole As AstSTEELAUTOMATIONLib.Role)

        ' Set all the attributes for a beam.
        '------------------------------------------------------------------------'
        ' Params:       Bar Role (AstSTEELAUTOMATIONLib.Role)
        ' Returns:      None
        '------------------------------------------------------------------------'

        ' Don't have to check the User Bar type for Curves or Fingers as
        ' CREATE_SPECIALPART macro does this before it can call this bubroutine 
        If BeamRole.ClassType <> AstSTEELAUTOMATIONLib.eClassType.EC_BEAM Then
            ' Any other class type is returned unchanged.
            Exit Sub
        End If

        ' ***********************
        ' Roll Forming Attributes
        ' ***********************

        'AST_ATTRIBUTE_REDRILL_DIM = 18  - CREATE_GEN_DRILL_DIM
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_DIM) = 1
        'AST_ATTRIBUTE_REDRILL_GEN = 2   - CREATE_GEN_DRILL
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_GEN) = 1
        'AST_ATTRIBUTE_REDRILL_HOLE = 0  - CREATE_AUTO_DRILL
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_HOLE) = 1
        'AST_ATTRIBUTE_REDRILL_LIP = 20   - CREATE_FORWARD_CUT used for splitting the beam
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_LIP) = 1
        'AST_ATTRIBUTE_REDRILL_TOC = 22   - CREATE_BEAM_TOC
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_TOC) = 1
        'AST_ATTRIBUTE_REDRILL_ATTCAP = 4  CREATE_GEN_ATT_CAP
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ATTCAP) = 1
        'AST_ATTRIBUTE_REDRILL_GENROLL = 7 - Used for Generic Rolling operation (Type 1)
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_GENROLL) = 1
        'AST_ATTRIBUTE_REDRILL_NOTCH = 1 - CREATE_PROF_NOTCH
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_NOTCH) = 1
        'AST_ATTRIBUTE_ROLL_TWIST = 31  - CREATE_TWIST
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_ROLL_TWIST) = 1
        'AST_ATTRIBUTE_REDRILL_GENCONT = 32 - Used for Generic Contouring operation (Type 1) to represent the
        '                                     corrugation effect on the web
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_GENCONT) = 1
        'AST_ATTRIBUTE_REDRILL_GENSHEAR = 29 - Used for Generic Shear operation (Type 1)
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_GENSHEAR) = 1
        'AST_ATTRIBUTE_REDRILL_GENDUMMYSHEAR = 30 - Used for Representation purposes only
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_GENDUMMYSHEAR) = 1

        'AST_ATTRIBUTE_REDRILL_RIVET  = 19  -  Used for automatic cleats so will be removed at estimation stage.
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_RIVET) = 1
        'AST_ATTRIBUTE_REDRILL_CLEVIS = 21  -  Used for automatic cleats so will be removed at estimation stage.
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_CLEVIS) = 1
        'AST_ATTRIBUTE_REDRILL_WELD = 5  - CREATE_WELD_GUT & CREATE_WELD_2D
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_WELD) = 1

        ' ***********************
        ' Geometric Cut Attributes
        ' ***********************

        'AST_ATTRIBUTE_REDRILL_BEO = 3      -  CREATE_BEVEL_CUT
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_BEO) = 1
        'AST_ATTRIBUTE_REDRILL_CUT = 8      -  CREATE_SHORTENING
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_CUT) = 1
        'AST_ATTRIBUTE_REDRILL_MASTER = 6   -  CREATE_TAPER_CUT
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_MASTER) = 1
        'AST_ATTRIBUTE_REDRILL_SLOT = 27    -  CREATE_BEVEL_SLOT
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_SLOT) = 1
        'AST_ATTRIBUTE_REDRILL_STRAIGHT = 28  -   CREATE_FORWARD_DOUBLE_CUT
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_STRAIGHT) = 1
        'AST_ATTRIBUTE_REDRILL_T = 25   - CREATE_FORWARD_CUT used for splitting the beam
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_T) = 1
        'AST_ATTRIBUTE_REDRILL_TAPER = 26   - CREATE_ANGLE_CUT
        BeamRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_TAPER) = 1

    End Sub

    ''' <summary>
    ''' Enables the rotational, depth and axial attributes below. Of the axial ones, only ZPZ_X is
    ''' set.
    ''' </summary>
    Friend Shared Sub EnableBoltAttributes(ByRef BoltRole As AstSTEELAUTOMATIONLib.Role)


        '---------------------------------------------------------------------------------------------------------'
        ' Set all the attributes for a Bolt.
        '
        ' Params:     (ByRef)BoltRole (AstSTEELAUTOMATIONLib.Role)
        ' Return:     None
        '---------------------------------------------------------------------------------------------------------'

        ' Rotational directions
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_XMX) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_YMX) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_YPX) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZPX) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZMX) = 1

        ' Depth direct ions
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_X) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_Y) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_Z) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_SELF_INSIDE) = 1
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_TGT_INSIDE) = 1

        ' Axial Directions
        BoltRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_X) = 1
    End Sub

    ''' <summary>
    ''' Unlike bolts, plates also get the OUTSIDE depth attributes and the axial ZPZ_Y and ZPZ_Z.
    ''' </summary>
    Friend Shared Sub EnablePlateAttributes(ByRef PlateRole As AstSTEELAUTOMATIONLib.Role)

        '------------------------------------------------------------------------'
        ' Set all Plate part attributes
        ' Params:       PlateRole - (AstSTEELAUTOMATIONLib.Role)
        '------------------------------------------------------------------------'

        ' Rotational directions
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_XMX) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_YMX) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_YPX) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZMX) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZPX) = 1

        ' Depth directions
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_TGT_OUTSIDE) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_SELF_OUTSIDE) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_TGT_INSIDE) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_SELF_INSIDE) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_X) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_Y) = 1

        ' Axial directions
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_X) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_Y) = 1
        PlateRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_Z) = 1

    End Sub

    ''' <summary>
    ''' Same attribute set as plates, plus YPY_Z, except that XPX_ZMX is switched off.
    ''' </summary>
    Friend Shared Sub EnableSpecialPartAttributes(ByRef SpecialPartRole As AstSTEELAUTOMATIONLib.Role)

        '---------------------------------------------------------------------------------------------------------'
        ' Params:      (ByRef)PartRole(AstSTEELAUTOMATIONLib.Role)
        ' Return:       None
        '--------------------------------------------------------------------------------------------------------'
        ' Rotational directions
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_XMX) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_YMX) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_YPX) = 1
        ' This is the one attribute set to 0 in these routines, so the ZMX changeover stays
        ' disabled for special parts.
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZMX) = 0
        'Setting bar role eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZPX = 1 which
        'would allow a changeover on zpx, i.e. a mirror about the x axis. Reason for which
        'is to allow plate rotation when hole positions are not symetrical about the
        'y axis - see clevis pin support & swept haunch fixing - will affect eaves
        'flap support as has symetrical hole positions
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_XPX_ZPX) = 1

        ' Depth directions
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_X) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_Y) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_Z) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_SELF_OUTSIDE) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_TGT_OUTSIDE) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_SELF_INSIDE) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_YPY_TGT_INSIDE) = 1

        ' Axial directions
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_X) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_Y) = 1
        SpecialPartRole.Attribute(eAttributeCodes.AST_ATTRIBUTE_REDRILL_ZPZ_Z) = 1

    End Sub

    ''' <summary>
    ''' The resource name is the assembly name, a dot, then the file name. For example, "MyAddIn"
    ''' and "Images.Logo.bmp" give "MyAddIn.Images.Logo.bmp".
    ''' </summary>
    Public Shared Function LoadPictureFromEmbeddedResource( _
       ByVal ThisFileName As String, _
       ByVal CurrentAssembly As System.Reflection.Assembly) As System.Drawing.Image

        Dim ThisStream As Stream
        Dim LoadedBitmap As System.Drawing.Image

        ' Any failure is caught below, including the not-found case thrown here. The function then
        ' returns Nothing instead of raising an exception, so callers must check the result.
        Try
            ' Load the stream containg the bitmpat by getting a stream directly from 
            ' the assembly manifest(we know the file name and namespace)
            ThisStream = CurrentAssembly.GetManifestResourceStream( _
               CurrentAssembly.GetName.Name & "." & ThisFileName)

            ' Create a Bitmap object from the embedded resource
            If Not ThisStream Is Nothing Then
                ' The stream is not closed here. Image.FromStream needs the stream to stay open
                ' for as long as the image is used.
                LoadedBitmap = System.Drawing.Image.FromStream(ThisStream)
            Else
                Throw New Exception("The bitmap specified has not been found within the resources")
            End If

        Catch ex As Exception
        End Try

        ' Return the picture
        Return LoadedBitmap

    End Function


End Class
