' Stand-in for the CAD host (Civil 3D's COM API): corridors, baselines and sample lines.
Namespace Autodesk.AECC.Interop.Roadway
    Public Class AeccCorridor
    End Class

    Public Class AeccBaseline
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.Land
    Public Class AeccSampleLineGroup
    End Class
End Namespace
