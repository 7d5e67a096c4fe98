' Holds album, artist, track and comment text plus two flags as public fields, with no logic of
' its own.
Option Explicit On
Option Strict On

Public Class tagInfoMemory

  ''' <summary>
  ''' Each text field starts as an empty string rather than Nothing.
  ''' </summary>
  Public myAlbum As String = String.Empty
  Public myArtist As String = String.Empty
  Public myTrackTile As String = String.Empty
  Public myTrackYear As String = String.Empty
  Public myTrackGenre As String = String.Empty
  Public myTrackPosition As String = String.Empty
  Public myComment As String = String.Empty

  Public isCustom As Boolean = False
  ''' <summary>
  ''' With no initializer this starts False, the Boolean default, the same as isCustom.
  ''' </summary>
  Public isTagged As Boolean

End Class
