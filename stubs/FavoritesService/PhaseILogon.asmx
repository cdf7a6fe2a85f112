<%@ WebService Class="FavoritesService.PhaseILogon" %>
