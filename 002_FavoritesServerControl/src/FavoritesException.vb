'The fault codes of the Favorites service that callers of the service compare with
Public Enum FavoritesException
    Success = 0
    ObjectAlreadyExists = 1014
End Enum
