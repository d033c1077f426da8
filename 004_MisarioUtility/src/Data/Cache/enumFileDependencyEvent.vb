Imports Misario.Utility.Collections
Imports Misario.Utility.Design
Imports Misario.Utility.Validation
Imports System
Imports System.Runtime.InteropServices

Namespace Data.Cache

    ''' <summary>
    ''' Enumeration of all possible File events to cause an
    ''' automatic change in CacheModel
    ''' </summary>
    <Flags(), CLSCompliant(True)> _
    Public Enum enumFileDependencyEvent
        ''' <summary>
        ''' Bit flags meant to be combined, e.g. Changed Or Deleted = 5; None is 0.
        ''' </summary>
        None = 0
        Changed = 1
        Created = 2
        Deleted = 4
        Renamed = 8
        [Error] = 16
        FileSystemModified_All = Changed Or Created Or Deleted Or Renamed
    End Enum

End Namespace
