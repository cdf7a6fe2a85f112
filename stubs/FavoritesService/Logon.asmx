<%@ WebService Class="FavoritesService.Logon" %>
