<%@ WebService Class="FavoritesService.Account2" %>
