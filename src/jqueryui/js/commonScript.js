// Shared page helpers: none are needed by the print preview (its helpers are inline in the page).
