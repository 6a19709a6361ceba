// Browser history needs nothing beyond the browser's own; kept so pages that include this file still load.
