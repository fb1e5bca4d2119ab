// Client script of the site's pages: frame and tab navigation.

// Opens a module navigator in the main page's work area. Returning false keeps the link from
// posting back.
function showNavigator(link, url) {
    document.getElementById('objiframe').src = url.replace(/\\/g, '/').replace(/^\//, '');
    return false;
}
