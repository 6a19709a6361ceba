// The presentation pages need no plug-in; kept so older pages that include this file still load.
