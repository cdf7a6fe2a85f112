<%@ WebService Class="FavoritesService.Report2" %>
