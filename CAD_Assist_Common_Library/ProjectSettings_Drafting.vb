''' <summary>
''' The drafting settings of one project, kept in SUPPORT\Project Settings.xlsx of the project
''' folder. HelperFunctions.update_memory_from_settings copies them into the plug-in's user
''' settings (the booleans as "Yes"/"No").
''' </summary>
Public Class ProjectSettings_Drafting

    Public Property ProjectName As String
    ''' <summary>Name prefix of the title block, e.g. "TB" matches "TB0012".</summary>
    Public Property PrefixTitleBlock As String
    ''' <summary>Name prefix of the layout block (the title-block XRef in SUPPORT).</summary>
    Public Property PrefixLayoutBlock As String
    ''' <summary>File-name prefix of presentation drawings.</summary>
    Public Property PrefixPresentationDrawing As String
    ''' <summary>File-name prefix of main (XRef) drawings.</summary>
    Public Property PrefixMainDrawing As String
    ''' <summary>Text written into the REVISION attribute of working drawings.</summary>
    Public Property WorkingDwgRevisionNumber As String
    ''' <summary>Prefix of the signature attribute tags and signature blocks.</summary>
    Public Property PrefixSignature As String
    ''' <summary>Bare name (no folder, no extension) of the .dwg and .las files in SUPPORT.</summary>
    Public Property DefaultCADSettingsFile As String

    Public Property IncludeDateInLastRev As Boolean
    Public Property AttachDetachDraft As Boolean
    Public Property BindLayoutBlock As Boolean
    Public Property RevCloudLayerControl As Boolean
    Public Property ShiftTextToTextLayer As Boolean
    Public Property ShiftHatchToHatchLayer As Boolean
    Public Property ShiftDimToDimLayer As Boolean
    Public Property ShowColorsByLayer As Boolean
    Public Property CheckEntitiesInLayer0 As Boolean

End Class
