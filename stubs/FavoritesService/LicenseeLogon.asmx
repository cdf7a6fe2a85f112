<%@ WebService Class="FavoritesService.LicenseeLogon" %>
