<%@ WebService Class="FavoritesService.PhaseIAccount" %>
