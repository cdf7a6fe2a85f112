// Client script of the FavoritesServerControl. Each edit posts the page's form with
// FavoritesServerControlCommand, the fields that the control's LoadPostData reads for that
// command, and an input named after the control's UniqueID, so that LoadPostData is called.
var gsInFavCtrlDrag = false;
var gsDragFavID = null;

function FavoritesPost(uniqueID, command, fields) {
    var holder = document.getElementById('inputHolder');
    fields.FavoritesServerControlCommand = command;
    fields[uniqueID] = 'FavoritesServerControl';
    for (var name in fields) {
        var input = document.createElement('input');
        input.type = 'hidden';
        input.name = name;
        input.value = fields[name];
        holder.appendChild(input);
    }
    holder.closest('form').submit();
}

function StartRename(anchorName, uniqueID, favID) {
    var name = prompt('New name of the favorite:', document.getElementsByName(anchorName)[0].textContent);
    if (name != null) FavoritesPost(uniqueID, 'RenameFavorite', { FavoriteID: favID, NewFavoriteName: name });
}

function StartRenameCat(spanID, uniqueID, catID) {
    var name = prompt('New name of the folder:', document.getElementById(spanID).textContent);
    if (name != null) FavoritesPost(uniqueID, 'RenameCategory', { CategoryID: catID, NewCategoryName: name });
}

function StartNewCat(spanID, catID, uniqueID) {
    var name = prompt('Name of the new folder:', '');
    if (name != null) FavoritesPost(uniqueID, 'AddCategory', { ParentID: catID, NewFavoritesCategoryName: name });
}

function StartNewFavorite(spanID, catID, uniqueID) {
    var name = prompt('Name of the new favorite:', '');
    if (name == null) return;
    var uri = prompt('URL of the new favorite:', 'http://');
    if (uri != null) FavoritesPost(uniqueID, 'AddFavorite', { ParentID: catID, FriendlyName: name, FavoritesNewURI: uri });
}

// ondragstart of a favorite's icon
function HandleDrag() {
    gsInFavCtrlDrag = true;
    gsDragFavID = event.target.getAttribute('FavID');
    event.dataTransfer.setData('text', gsDragFavID);
}

// ondragenter and ondragover of a folder: allows the drop
function CancelDefault() {
    if (gsInFavCtrlDrag) event.preventDefault();
}

// ondrop of a folder: moves the favorite there, or copies it when ctrl is held
function HandleDrop(uniqueID) {
    event.preventDefault();
    if (!gsInFavCtrlDrag) return;
    gsInFavCtrlDrag = false;
    var target = (event.target.closest ? event.target : event.target.parentNode).closest('[CatID]');
    FavoritesPost(uniqueID, event.ctrlKey ? 'CopyFavorite' : 'MoveFavorite', { FavID: gsDragFavID, CatID: target.getAttribute('CatID') });
}
