' Stand-in for the Sentinel hardware key's .NET classes: the constructors Util calls, and nothing
' that answers for a key.
Public Class SentinelKey
    Public Class FeatureInfo
    End Class
End Class

Public Class SentinelKeysLicense
End Class
