' Requests driving directions from the Google Maps Directions XML service and maps the reply into
' a route → leg → step object tree. The four GetRoute overloads differ only in how they build the
' request URL: from URL-encoded address text or from invariant-formatted coordinates, each with or
' without one waypoint. All of them hand the URL to DoRequest. DoRequest appends the shared
' ClientID, issues a GET, checks the status element and copies every leg and step into the model.
' Failures are logged rather than thrown, so callers receive an empty or partially filled route.
Imports System.Xml
Imports System.Net
Imports System.Xml.XPath
Imports System.IO

Namespace Geo
    ''' <summary>
    ''' One instruction step. Distance and Duration hold the numeric value elements of the reply,
    ''' and Text holds the html_instructions content unchanged.
    ''' </summary>
    Public Class GoogleMapsStep
        Public Property StartLat As Double
        Public Property StartLng As Double
        Public Property EndLat As Double
        Public Property EndLng As Double
        Public Property Distance As Long
        Public Property Duration As Integer
        Public Property Text As String

    End Class
    ''' <summary>
    ''' One leg with its totals, addresses and end coordinates, plus its steps in the order they
    ''' appear in the reply.
    ''' </summary>
    Public Class GoogleMapsLeg
        Public Property [Step] As New List(Of GoogleMapsStep)
        Public Property Distance As Long
        Public Property Duration As Integer
        Public Property StartAddress As String
        Public Property EndAddress As String
        Public Property StartLat As Double
        Public Property StartLng As Double
        Public Property EndLat As Double
        Public Property EndLng As Double
    End Class

    ''' <summary>
    ''' Returned by every successful DoRequest call. Leg stays empty when the request fails before
    ''' any leg is parsed.
    ''' </summary>
    Public Class GoogleMapsRoute
        Public Property Leg As New List(Of GoogleMapsLeg)
    End Class
    Public Module GoogleMaps
        ''' <summary>
        ''' Appended verbatim after "sensor=false" on every request and written to the log with it,
        ''' so a non-empty value needs its own leading "&amp;" to form a separate query parameter.
        ''' </summary>
        Public ClientID As String = ""

        ''' <summary>
        ''' Placeholders 0 to 3 are origin latitude/longitude and destination latitude/longitude.
        ''' The waypoint variant adds the waypoint latitude/longitude as placeholders 4 and 5.
        ''' </summary>
        Private urlCoorinatesFormat As String = _
           "http://maps.google.com/maps/api/directions/xml?origin={0},{1}&destination={2},{3}&sensor=false"
        Private urlCoorinatesWaypointFormat As String = _
           "http://maps.google.com/maps/api/directions/xml?origin={0},{1}&destination={2},{3}&waypoints={4},{5}&sensor=false"
        ''' <summary>
        ''' Address text is URL-encoded before it is inserted into the query string.
        ''' </summary>
        Private urlAddressFormat As String = _
           "http://maps.google.com/maps/api/directions/xml?origin={0}&destination={1}&sensor=false"
        Private urlAddressWaypointFormat As String = _
           "http://maps.google.com/maps/api/directions/xml?origin={0}&destination={1}&waypoints={2}&sensor=false"

        ''' <summary>
        ''' Runs the request and builds the route. Any exception, whether network, non-OK status or
        ''' a parse error, is caught and logged, and the route as filled so far is returned.
        ''' </summary>
        Private Function DoRequest(ByVal url As String) As GoogleMapsRoute
            Dim oRoute As New GoogleMapsRoute

            Dim request As WebRequest = Nothing
            Dim response As WebResponse = Nothing
            Dim reader As XmlTextReader = Nothing
            Dim xmlDoc As XPathDocument = Nothing
            Dim xNav As XPathNavigator, xSel As XPathNavigator = Nothing
            Dim nodes As XPathNodeIterator = Nothing
            Dim Stepnodes As XPathNodeIterator = Nothing
            Try
                Logging.TraceInformation("Send Google request: " & vbNewLine & url & ClientID)
                request = WebRequest.Create(url & ClientID)
                request.Method = "GET"
                ' Passes the current user's default network credentials to the proxy, for networks
                ' where the proxy requires authentication.
                request.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
                response = request.GetResponse()
                reader = New XmlTextReader(response.GetResponseStream())
                ' Without a resolver the reader does not fetch external resources such as DTDs
                ' referenced by the response.
                reader.XmlResolver = Nothing

                xmlDoc = New XPathDocument(reader)
                xNav = xmlDoc.CreateNavigator()
                ' If the status element is missing, no check is made and parsing simply finds
                ' whatever legs exist.
                xSel = xNav.SelectSingleNode("/DirectionsResponse/status")

                If xSel IsNot Nothing Then

                    Dim status As String = xSel.TypedValue
                    ' The comparison is case-insensitive. Any other status throws into the catch
                    ' below, so the caller gets an empty route instead of an exception.
                    If status.ToLower <> "ok" Then
                        Throw New System.Exception(String.Format("Request failed with status: {0}", status))

                    End If

                End If

                ' The path matches legs under every route element, so if several routes were
                ' returned, all their legs end up in this single Leg list.
                nodes = xNav.Select("/DirectionsResponse/route/leg")

                While nodes IsNot Nothing AndAlso nodes.MoveNext()

                    Dim oLeg As New GoogleMapsLeg
                    xSel = nodes.Current.SelectSingleNode("start_address")
                    If xSel IsNot Nothing Then
                        oLeg.StartAddress = xSel.TypedValue
                    End If

                    xSel = nodes.Current.SelectSingleNode("end_address")
                    If xSel IsNot Nothing Then
                        oLeg.EndAddress = xSel.TypedValue
                    End If

                    xSel = nodes.Current.SelectSingleNode("start_location/lat")
                    If xSel IsNot Nothing Then
                        ' The invariant culture makes "48.137" parse as 48.137 even on systems
                        ' whose decimal separator is a comma.
                        oLeg.StartLat = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                    End If

                    xSel = nodes.Current.SelectSingleNode("start_location/lng")
                    If xSel IsNot Nothing Then
                        oLeg.StartLng = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                    End If

                    xSel = nodes.Current.SelectSingleNode("end_location/lat")
                    If xSel IsNot Nothing Then
                        oLeg.EndLat = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                    End If

                    xSel = nodes.Current.SelectSingleNode("end_location/lng")
                    If xSel IsNot Nothing Then
                        oLeg.EndLng = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                    End If

                    xSel = nodes.Current.SelectSingleNode("duration/value")
                    If xSel IsNot Nothing Then
                        ' Integer.Parse uses the current culture. A value that is not an integer
                        ' throws and ends parsing of all remaining legs.
                        oLeg.Duration = Integer.Parse(xSel.TypedValue)
                    End If

                    xSel = nodes.Current.SelectSingleNode("distance/value")
                    If xSel IsNot Nothing Then
                        oLeg.Distance = Long.Parse(xSel.TypedValue)
                    End If

                    ' This path is relative to the current leg, so only that leg's steps are
                    ' collected.
                    Stepnodes = nodes.Current.Select("step")
                    While Stepnodes IsNot Nothing AndAlso Stepnodes.MoveNext()
                        Dim oStep As New GoogleMapsStep
                        xSel = Stepnodes.Current.SelectSingleNode("start_location/lat")
                        If xSel IsNot Nothing Then
                            oStep.StartLat = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        End If
                        xSel = Stepnodes.Current.SelectSingleNode("start_location/lng")
                        If xSel IsNot Nothing Then
                            oStep.StartLng = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        End If
                        xSel = Stepnodes.Current.SelectSingleNode("end_location/lat")
                        If xSel IsNot Nothing Then
                            oStep.EndLat = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        End If
                        xSel = Stepnodes.Current.SelectSingleNode("end_location/lng")
                        If xSel IsNot Nothing Then
                            oStep.EndLng = Double.Parse(xSel.TypedValue, System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        End If
                        xSel = Stepnodes.Current.SelectSingleNode("duration/value")
                        If xSel IsNot Nothing Then
                            oStep.Duration = Integer.Parse(xSel.TypedValue)
                        End If
                        xSel = Stepnodes.Current.SelectSingleNode("distance/value")
                        If xSel IsNot Nothing Then
                            oStep.Distance = Long.Parse(xSel.TypedValue)
                        End If
                        xSel = Stepnodes.Current.SelectSingleNode("html_instructions")
                        If xSel IsNot Nothing Then
                            oStep.Text = xSel.TypedValue
                        End If
                        oLeg.Step.Add(oStep)
                    End While
                    ' A leg is added only after all its steps parsed. An exception mid-leg drops
                    ' that leg but keeps the legs added before it.
                    oRoute.Leg.Add(oLeg)
                End While
            Catch ex As Exception
                Logging.TraceError("Google abfrage", " ", ex, SyteTra.Log.TraceMessage.DisplayTypes.Notifier)
            Finally
                ' Closing in Finally releases the connection even when status checking or parsing
                ' threw.
                If response IsNot Nothing Then
                    response.Close()
                End If
                If reader IsNot Nothing Then
                    reader.Close()
                End If
            End Try
            Return oRoute
        End Function


        ''' <summary>
        ''' If building the URL throws, this returns Nothing, whereas failures inside DoRequest
        ''' yield an empty or partial route.
        ''' </summary>
        Public Function GetRoute(ByVal origin As String, ByVal destination As String) As GoogleMapsRoute
            Dim url As String = String.Empty
            Try
                'Figure out the url to request
                url = String.Format(urlAddressFormat, WebUtility.UrlEncode(origin), WebUtility.UrlEncode(destination))
            Catch ex As Exception
                Return Nothing
            End Try

            Return DoRequest(url)
        End Function

        ''' <summary>
        ''' Accepts a single waypoint, encoded the same way as origin and destination.
        ''' </summary>
        Public Function GetRoute(ByVal origin As String, ByVal destination As String, ByVal waypoint As String) As GoogleMapsRoute

            Dim url As String = String.Empty
            Try
                'Figure out the url to request
                url = String.Format(urlAddressWaypointFormat, _
                  WebUtility.UrlEncode(origin), _
                  WebUtility.UrlEncode(destination), _
                  WebUtility.UrlEncode(waypoint))
            Catch ex As Exception
                Return Nothing
            End Try

            Return DoRequest(url)
        End Function

        Public Function GetRoute(ByVal originLat As Double, ByVal originLng As Double, ByVal destinationLat As Double, ByVal destinationLng As Double) As GoogleMapsRoute
            ' The invariant format keeps 48.1374 as "48.1374". A comma decimal would clash with
            ' the comma that separates latitude and longitude in the URL.
            Dim url As String = String.Format(Globalization.CultureInfo.InvariantCulture.NumberFormat, _
               urlCoorinatesFormat, _
               originLat, _
               originLng, _
               destinationLat, _
               destinationLng)
            Return DoRequest(url)
        End Function

        ''' <summary>
        ''' Same as the four-coordinate overload, with the waypoint filling placeholders 4 and 5.
        ''' </summary>
        Public Function GetRoute(ByVal originLat As Double, ByVal originLng As Double, ByVal destinationLat As Double, ByVal destinationLng As Double, ByVal waypointLat As Double, ByVal waypointLng As Double) As GoogleMapsRoute
            Dim url As String = String.Format(Globalization.CultureInfo.InvariantCulture.NumberFormat, _
               urlCoorinatesWaypointFormat, _
               originLat, _
               originLng, _
               destinationLat, _
               destinationLng, _
               waypointLat, _
               waypointLng)
            Return DoRequest(url)
        End Function


    End Module
End Namespace
