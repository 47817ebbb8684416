// Client script for CollapsibleDataGrid: a page includes it so that header clicks fold and unfold
// their groups' rows.

// Hides the rows named in rowIDs (each followed by a comma) when the header shows collapsibleText,
// else shows them, and swaps the header's text.
function ShowHideData(cell, rowIDs, collapsibleText, expandableText) {
    var fold = cell.innerHTML == collapsibleText;
    var ids = rowIDs.split(',');
    for (var i = 0; i < ids.length; i++) {
        if (ids[i] != '') {
            document.getElementById(ids[i]).style.display = fold ? 'none' : '';
        }
    }
    cell.innerHTML = fold ? expandableText : collapsibleText;
}

// Folds the group of each header Label named in cellIDs (each followed by a comma), as a click would.
function CollapseAllData(cellIDs) {
    var ids = cellIDs.split(',');
    for (var i = 0; i < ids.length; i++) {
        if (ids[i] != '') {
            document.getElementById(ids[i]).click();
        }
    }
}
