' Receives four Single multipliers, for height, radius, roof colour and body colour, in one
' notification call.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("E15326A0-4C85-4CB5-8766-4DE53B197084")> Public Interface INSTransform

    Sub MultiplierChanged(ByVal fHeightMultiplier As Single, ByVal fRadiusMultiplier As Single, ByVal fRoofColorMultiplier As Single, ByVal fBodyColorMultiplier As Single)

End Interface
