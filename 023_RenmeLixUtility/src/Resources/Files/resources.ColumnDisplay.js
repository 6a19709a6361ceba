// Behaviour of the scenario report: sections that open and close, description pop-ups, and the
// scenario columns and maps chosen for the left and right side.
function toggle(sectionId) {
  var section = document.getElementById(sectionId);
  if (!section) return;
  var open = section.style.display != "none";
  section.style.display = open ? "none" : "block";
  var img = document.getElementById(sectionId.replace(/Section$/, "") + "IMG");
  if (img) img.src = open ? "Images/Section_plus.gif" : "Images/Section_minus.gif";
}
function ShowTooltip(e, id) {
  var tip = document.getElementById(id);
  if (!tip) return;
  tip.style.left = (e.clientX + 12 + document.body.scrollLeft) + "px";
  tip.style.top = (e.clientY + 12 + document.body.scrollTop) + "px";
  tip.style.display = "block";
}
function HideTooltip(id) {
  var tip = document.getElementById(id);
  if (tip) tip.style.display = "none";
}
// Shows the value columns (col id = scenario + type + side) of the chosen scenario on one side;
// "[all scenarios]" shows all of them and "[none]" none.
function showScenario(side, scenario) {
  var cols = document.getElementsByTagName("col");
  for (var i = 0; i < cols.length; i++) {
    var id = cols[i].id;
    if (id.length < side.length || id.substring(id.length - side.length) != side) continue;
    var show = scenario == "[all scenarios]" || id.indexOf(scenario + "_") == 0;
    cols[i].style.visibility = show ? "visible" : "collapse";
  }
}
// Shows the exported map of the chosen scenario on one side.
function showMap(side, scenario) {
  var img = document.getElementById(side + "Map");
  if (!img) return;
  if (scenario == "[none]") { img.style.display = "none"; return; }
  img.src = "Images/" + scenario + "_map.jpg";
  img.style.display = "inline";
}
function printReport(url) {
  window.open(url);
}
