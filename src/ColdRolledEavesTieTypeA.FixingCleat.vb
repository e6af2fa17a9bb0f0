Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib
Imports ASBaseLibrary.ConstructionHelpers

Partial Friend Class ColdRolledEavesTieTypeA

    ''' <summary>
    ''' The flat-bar cleat a tie end bolts to. CS stands on Member with its Y axis pointing to the
    ''' tie, whose bolt the caller puts at the fixing cleat hole distance along it, so the cleat
    ''' runs twice that distance from CS's origin and the tie bolt sits at its middle. One bolt
    ''' along CS Y through the cleat's start fixes it to Member; MemberThickness is added to its
    ''' grip (the caller passes 0 for the eaves beam). The bolt and the hole in Member go to
    ''' CreatedObjects; the caller adds the returned cleat itself. IsBoltingToTopFB changes
    ''' nothing here: the caller has placed CS already.
    ''' </summary>
    Private Shared Function CreateFixingCleat(ByVal BoltRole As Role, ByVal CS As CS3d, ByVal Member As StraightBeam, ByVal MemberThickness As Double, ByVal IsBoltingToTopFB As Boolean, ByVal BoltDiameter As Single, ByRef CreatedObjects As AstObjectsArr) As StraightBeam
        Dim CleatEnd As Point3d = CS.Origin
        Dim Along As Vector3d = CS.YAxis
        Along.Multiply(2 * m_EB_FIXING_CLEAT_HOLE_DISTANCE)
        CleatEnd.Add(Along)
        Dim Cleat As StraightBeam = m_Joint.CreateStraightBeam(m_FixingBracketTypeNameText, m_FixingBracketSectionName, m_Role_TIE_Bracket, CS.Origin, CleatEnd, CS)
        Cleat.Material = EavesBraceCleatMaterial
        Cleat.Coating = EavesBraceCleatCoating
        Cleat.Denotation = EavesBraceCleatName
        Cleat.ItemNumber = EavesBraceCleatCommodity

        Dim BoltCS As New CS3d
        BoltCS.Matrix3d = CS.Matrix3d
        BoltCS.RotateCSAroundX(-Math.PI / 2)
        Dim CleatBolt As Bolt = m_Joint.CreateBoltInfinitMid(BoltRole, EavesTieBoltsMaterial, EavesTieBoltsType, 0, 0, 1, 1, BoltDiameter, BoltCS)
        CleatBolt.BoltSet = EavesTieBoltsAssembly
        CleatBolt.SetHoleTolerance(2, True)
        Dim BoltedParts As AstObjectsArr = m_Joint.CreateObjectsArray
        BoltedParts.Add(Cleat)
        BoltedParts.Add(Member)
        CleatBolt.Connect(BoltedParts, eAssembleLocation.SITE_)
        CleatBolt.BindingLengthAddition = MemberThickness
        CreatedObjects.Add(CleatBolt)
        ColdRolledStrutTypeA.CreateHoles(Member, BoltCS, "Round", 1, 1, 0, 0, BoltDiameter, CreatedObjects)
        Return Cleat
    End Function
End Class
