' Holds a CHelpGenClientAgent, creating it on Connect and releasing it on Disconnect; errors in
' either method are logged through ErrorHandle and not raised.
Option Strict Off
Option Explicit On

Friend Class CHelpGenClient
	Const mcstrModuleName As String = "CHelpGenClient"


    Private mobjAgent As CHelpGenClientAgent


    ''' <summary>
    ''' Each call creates a fresh agent and replaces any earlier one without calling its Disconnect;
    ''' on an error the result stays 0.
    ''' </summary>
    Public Function Connect(ByVal robjApp As Object) As Integer

        On Error GoTo L1

        mobjAgent = New CHelpGenClientAgent

        Connect = mobjAgent.Connect(robjApp)


L0:
        Exit Function
L1:

        Call ErrorHandle(Err, Erl, "", "Connect", mcstrModuleName)
        Resume L0

    End Function

    ''' <summary>
    ''' Returns 0 in every path, since no result is assigned.
    ''' </summary>
    Public Function Disconnect() As Integer

        On Error GoTo L1

        If Not (mobjAgent Is Nothing) Then
            mobjAgent.Disconnect()
            mobjAgent = Nothing
        End If
L0:
        Exit Function

L1:

        Call ErrorHandle(Err, Erl, "", "Disconnect", mcstrModuleName)
        Resume L0

    End Function

    Public ReadOnly Property Agent() As CHelpGenClientAgent
        Get
            Agent = mobjAgent
        End Get

    End Property
    ''' <summary>
    ''' Read through a shared member of CHelpGenClientAgent rather than through the agent held in
    ''' mobjAgent.
    ''' </summary>
    Public ReadOnly Property Server() As helpgen8.CHelpGenServer
        Get

            Return CHelpGenClientAgent.HelpGenServerProxy.HelpGenServerObject

        End Get
    End Property
End Class
