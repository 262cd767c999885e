' Declares the change-notification events of cVolunteer as one part of the partial class, with one
' EventHandler event for each question field. The events are only declared here. Subscribers
' attach with AddHandler or Handles, and the code that raises an event decides when it fires.
Imports System.Xml.Serialization
Imports fenvibex.DataTools

Partial Public Class cVolunteer
    Implements IDatabaseObject

#Region "Events"

    ''' <summary>
    ''' Each event has the standard EventHandler signature, so a single handler taking (sender As
    ''' Object, e As EventArgs) can be attached to several of these events.
    ''' </summary>
    Public Event questionb10Changed As EventHandler
    Public Event questionb11Changed As EventHandler

    Public Event questionc1Changed As EventHandler
    Public Event questionc2Changed As EventHandler
    Public Event questionc3Changed As EventHandler
    Public Event questionc4Changed As EventHandler
    Public Event questionc5Changed As EventHandler
    Public Event questionc6Changed As EventHandler

    Public Event questiond1Changed As EventHandler
    Public Event questiond2Changed As EventHandler
    Public Event questiond3Changed As EventHandler
    Public Event questiond4Changed As EventHandler
    Public Event questiond5Changed As EventHandler
    Public Event questiond6Changed As EventHandler

    ''' <summary>
    ''' The e group declares no questione5Changed event, so nothing can subscribe to that field
    ''' through these declarations.
    ''' </summary>
    Public Event questione1Changed As EventHandler
    Public Event questione2Changed As EventHandler
    Public Event questione3Changed As EventHandler
    Public Event questione4Changed As EventHandler
    Public Event questione6Changed As EventHandler
    Public Event questione7Changed As EventHandler
    Public Event questione8Changed As EventHandler
    Public Event questione9Changed As EventHandler
    Public Event questione10Changed As EventHandler
    Public Event questione11Changed As EventHandler
    Public Event questione12Changed As EventHandler
    Public Event questione13Changed As EventHandler
    Public Event questione14Changed As EventHandler
    Public Event questione15Changed As EventHandler

    Public Event questionf1Changed As EventHandler
    ''' <summary>
    ''' f1specifyChanged is a separate event from questionf1Changed, so a handler attached to one of
    ''' them is not called through the other.
    ''' </summary>
    Public Event f1specifyChanged As EventHandler

    Public Event questionf2Changed As EventHandler

#End Region

End Class
