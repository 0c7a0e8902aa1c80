' Stand-in for the weather service of the session (RDOSession.WeatherServices). The service is an
' outside server: here its places and their conditions are a local XML file ($REDEMPTION_WEATHER,
' else %APPDATA%/Redemption/weather.xml; weather.xml beside this file is a sample):
'   <weather><location code="USIL0001" city="Springfield" state="IL|Illinois" country="US|United States"
'       name="Springfield, IL" temperature="41" wind="10 mph NW" sky="Cloudy" saved="true">
'     <day day="Monday" date="12/14/2026" low="35" high="44" sky="Rain" />…</location></weather>
' ResolveLocation finds the places whose city fits the first part of "City[, State][, Country]" and
' whose state or country fits each other part (any of the values between "|", any case); the
' saved places (saved="true") are Locations, which Save writes back to the file.
Imports System.Xml.Linq

Namespace Redemption

    Partial Public Class IRDOSession
        Public ReadOnly Property WeatherServices As RDOWeatherServices
            Get
                Return New RDOWeatherServices()
            End Get
        End Property
    End Class

    Public Class RDOWeatherServices
        Private ReadOnly _file As String
        Private ReadOnly _data As XElement

        Friend Sub New()
            _file = Environment.GetEnvironmentVariable("REDEMPTION_WEATHER")
            If String.IsNullOrEmpty(_file) Then _file = IO.Path.Combine(If(Environment.GetEnvironmentVariable("APPDATA"), Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)), "Redemption", "weather.xml")
            _data = If(IO.File.Exists(_file), XElement.Load(_file), New XElement("weather"))
            Locations = New RDOWeatherLocations(_data.Elements("location").Where(Function(l) CStr(l.Attribute("saved")) = "true"))
        End Sub

        Public ReadOnly Property Locations As RDOWeatherLocations

        Public Function ResolveLocation(Location As String) As RDOWeatherLocations
            Dim parts = Location.Split(","c).Select(Function(p) p.Trim()).Where(Function(p) p <> "").ToArray()
            Return New RDOWeatherLocations(_data.Elements("location").Where(Function(l) parts.Length > 0 AndAlso Fits(l, "city", parts(0)) AndAlso
                                                                              parts.Skip(1).All(Function(p) Fits(l, "state", p) OrElse Fits(l, "country", p))))
        End Function

        Private Shared Function Fits(l As XElement, name As String, text As String) As Boolean
            Dim values = CStr(l.Attribute(name))
            Return values IsNot Nothing AndAlso values.Split("|"c).Any(Function(v) String.Equals(v.Trim(), text, StringComparison.OrdinalIgnoreCase))
        End Function

        ' the saved places to the file
        Public Sub Save()
            For Each l In _data.Elements("location")
                l.SetAttributeValue("saved", If(Locations.Item(CStr(l.Attribute("code"))) Is Nothing, Nothing, "true"))
            Next
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_file))
            _data.Save(_file)
        End Sub
    End Class

    Public Class RDOWeatherLocations
        Implements IEnumerable
        Private ReadOnly _list As List(Of RDOWeatherLocation)

        Friend Sub New(places As IEnumerable(Of XElement))
            _list = places.Select(Function(p) New RDOWeatherLocation(p)).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ' by 1-based index, or by code (Nothing where no place has it)
        Default Public ReadOnly Property Item(Index As Object) As RDOWeatherLocation
            Get
                If TypeOf Index Is String Then Return _list.Find(Function(l) l.Code = CStr(Index))
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Sub Add(Location As RDOWeatherLocation)
            If Item(Location.Code) Is Nothing Then _list.Add(Location)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class RDOWeatherLocation
        Private ReadOnly _place As XElement

        Friend Sub New(place As XElement)
            _place = place
        End Sub

        Public ReadOnly Property Code As String
            Get
                Return CStr(_place.Attribute("code"))
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return CStr(_place.Attribute("name"))
            End Get
        End Property

        Public Function GetCurrentConditions() As RDOWeatherConditions
            Return New RDOWeatherConditions With {
                .LocationName = Name, .Temperature = CStr(_place.Attribute("temperature")), .WindDisplay = CStr(_place.Attribute("wind")), .SkyText = CStr(_place.Attribute("sky")),
                .Forecast = _place.Elements("day").Select(Function(d) New RDOWeatherForecast With {
                    .Day = CStr(d.Attribute("day")), .[Date] = CStr(d.Attribute("date")), .Low = CStr(d.Attribute("low")), .High = CStr(d.Attribute("high")), .SkyText = CStr(d.Attribute("sky"))}).ToList()}
        End Function
    End Class

    Public Class RDOWeatherConditions
        Public Property LocationName As String
        Public Property Temperature As String
        Public Property WindDisplay As String
        Public Property SkyText As String
        Public Property Forecast As List(Of RDOWeatherForecast)
    End Class

    Public Class RDOWeatherForecast
        Public Property Day As String
        Public Property [Date] As String
        Public Property Low As String
        Public Property High As String
        Public Property SkyText As String
    End Class
End Namespace
