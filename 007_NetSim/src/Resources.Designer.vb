Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's texts, kept in Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("NetSim.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        ''' <summary>"Version {0}"</summary>
        Friend ReadOnly Property versionString() As String
            Get
                Return ResourceManager.GetString("versionString", Culture)
            End Get
        End Property

        ''' <summary>"Copyright © {0}-{1} {2}"</summary>
        Friend ReadOnly Property copyrightString() As String
            Get
                Return ResourceManager.GetString("copyrightString", Culture)
            End Get
        End Property

        Friend ReadOnly Property AboutNetSim() As String
            Get
                Return ResourceManager.GetString("AboutNetSim", Culture)
            End Get
        End Property

        Friend ReadOnly Property CoursewareMenu() As String
            Get
                Return ResourceManager.GetString("CoursewareMenu", Culture)
            End Get
        End Property

    End Module

End Namespace
