' Stand-in placeholder, filled by its issue.
