Imports DaltaRia.Framework.Common.Constants
Imports DaltaRia.Framework.Common.Logging
Imports aims
Partial Public Class Mapping

#Region "Map Services"

    ''' <summary>
    ''' Makes the main map on the connector and the given service. When a current map is passed,
    ''' the main map starts from its extent. Errors are logged, not raised.
    ''' </summary>
    Private Sub InitMainMap(ByVal service As String, Optional ByVal in_map_current As Map = Nothing)
        Try
            m_main_map = New Map
            InitMainMapSuccess = m_main_map.InitMap(m_AIMSConnector, service)

            If Not in_map_current Is Nothing Then
                m_main_map.DoZoomToExtent(in_map_current.Extent)
            End If

        Catch ex As Exception
            InitMainMapSuccess = False
            m_linefeed = TextConstants.CRLF
            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & "MESSAGE: " & ex.Message & m_linefeed & "SOURCE: " & ex.Source & m_linefeed & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

    ''' <summary>
    ''' Makes the overview map on the connector and the given service. Errors are logged, not raised.
    ''' </summary>
    Private Sub InitOverViewMap(ByVal service As String)
        Try
            m_overview_map = New Map
            InitOverViewMapSuccess = m_overview_map.InitMap(m_AIMSConnector, service)

        Catch ex As Exception
            InitOverViewMapSuccess = False
            m_linefeed = TextConstants.CRLF
            m_error_desc = "CLIENT: " & m_client_name & m_linefeed & "MESSAGE: " & ex.Message & m_linefeed & "SOURCE: " & ex.Source & m_linefeed & "STACK_TRACE: " & ex.StackTrace
            FileLogger.WriteLog(m_error_desc, m_log_source, LoggingConstants.ERROR_LOG)

        End Try

    End Sub

#End Region

End Class
