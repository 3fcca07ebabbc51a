' A field-only record for one object drawn on a map. It holds map coordinates, either as a single
' coorx/coory point or as coorlist, along with their projected screen point, rectangle and point
' list. It also keeps colors and alpha, status values, a selection flag and cluster grouping data.
' It has no methods.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports atscomm
Imports atsskin

''' <summary>
''' Format object presenting camera or alarm in the map.
''' </summary>
Public Class MapActiveObject
    Public id As Long
    Public type As Integer
    Public fontset As String
    Public code As Integer
    Public basecolor, duocolor, selectioncolor As Color
    Public alpha As Integer
    Public coorx As Double
    Public coory As Double
    ''' <summary>
    ''' The point-list counterpart of coorx/coory, with screenpointlist as its projected form on
    ''' screen.
    ''' </summary>
    Public coorlist As DoublePointList
    Public style As Integer
    Public eventstatus As Integer
    Public buttonstatus As Integer
    Public screenpoint As Point
    Public screenrectangle As Rectangle
    Public screenpointlist As List(Of Point)
    Public usertext As String
    Public isselected As Boolean
    Public stateoff As Integer
    Public stateon As Integer
    ''' <summary>
    ''' When set, clustercounter, clusterregion and clusterstatus describe the group this object is
    ''' drawn in.
    ''' </summary>
    Public isclustered As Boolean
    Public clustercounter As Integer
    Public clusterregion As Rectangle
    Public clusterstatus As Integer
End Class
