Namespace ___zalroto
Module StaticHelpers
End Module
End Namespace
