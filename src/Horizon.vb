' Nested data classes with public properties and no logic, forming object trees. desktop_pools
' holds a list of Pools, each wrapping one Pool summary. Pool_IC nests Base and vcextended, which
' wraps vcdata path strings, and addata reuses vcextended. VC lists serverSpec entries, and
' machinedata lists dtresults, each wrapping one dtdata.
Imports System.Dynamic
Imports System.Web.Script.Serialization
Imports VMware.Vim
Public Class Horizon

    Public Class desktop_pools

        ''' <summary>
        ''' Starts as an empty list on each new instance, so it is never Nothing unless reassigned.
        ''' </summary>
        Public Property results As New List(Of Pools)

    End Class

    Public Class Pools
        Public Property ID As String
        Public Property desktopSummaryData As Pool

    End Class
    Public Class Pool
        Public Property name As String
        ''' <summary>
        ''' Declared as String rather than Boolean, so it holds the text form.
        ''' </summary>
        Public Property enabled As String
        Public Property source As String


    End Class

    Public Class Pool_IC
        Public Property id As String
        Public Property base As Base
        Public Property automatedDesktopData As vcextended
    End Class

    Public Class Base
        Public Property name As String
    End Class

    Public Class vcextended
        Public Property virtualCenterNamesData As vcdata
    End Class

    Public Class vcdata
        Public Property parentVmPath As String
        Public Property snapshotPath As String
        Public Property hostOrClusterPath As String
        Public Property datacenterPath As String
    End Class

    Public Class addata
        Public Property virtualCenterProvisioningSettings As vcextended
    End Class

    Public Class VC
        ''' <summary>
        ''' No initializer, so this is Nothing until assigned and must be checked before iterating.
        ''' </summary>
        Public Property serverSpec As List(Of serverSpec)
    End Class
    Public Class serverSpec
        Public Property serverName As String
        Public Property serverType As String
    End Class

    Public Class dtdata
        Public Property name As String

    End Class
    Public Class dtresults
        Public Property data As dtdata

    End Class

    Public Class machinedata
        Public Property ID As String
        ''' <summary>
        ''' No initializer, so this is Nothing until assigned.
        ''' </summary>
        Public Property results As List(Of dtresults)
    End Class

End Class
