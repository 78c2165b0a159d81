' Stand-in for the Sentinel hardware-key library (namespace HM): the types C3DDLL's Util creates,
' constructors only. No key is made here and nothing answers a licence query.
Namespace HM

    Public Class SentinelKey

        Public Class FeatureInfo
        End Class

    End Class

    Public Class SentinelKeysLicense
    End Class

End Namespace
