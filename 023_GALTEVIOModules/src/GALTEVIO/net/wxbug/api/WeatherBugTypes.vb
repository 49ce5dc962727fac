' The data types of the WeatherBugWebServices SOAP proxy (the generated proxy code that was left out).
' Nothing in the site reads their fields (the desktop weather widget reads the REST feed), so they
' carry only their XML type names.
Namespace Global.GALTEVIO.net.wxbug.api

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Enum UnitType
        English
        Metric
    End Enum

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class ApiAlertData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class ApiForecastData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class ApiForecastIssueData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class ApiLocationData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class ApiStationData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class LiveCompactWeatherData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class LiveWeatherData
    End Class

    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.wxbug.net/")>
    Public Class LocationUSWorldCityData
    End Class

End Namespace
