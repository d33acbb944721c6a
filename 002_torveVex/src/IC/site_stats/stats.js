// Client functions the report list of MJLOG.reporter and the chart data call. The page sets q (its report
// parameters) and f (its filter). A report loads into its hidden frame and is copied into the report's _DIV.
function panel(id, url) {
  var row = document.getElementById(id), name = id.replace(/_panel$/, ''), frame = document.getElementById(id + '_frame');
  if (row.style.display != 'none' && !panel.again) { row.style.display = 'none'; return; }
  panel.again = false; row.style.display = '';
  frame.onload = function () { document.getElementById(name + '_DIV').innerHTML = frame.contentWindow.document.body.innerHTML; };
  frame.src = url + q + f;
}
function panelR(id, url) { panel.again = true; panel(id, url); }
function scrollToggle(id) { var d = document.getElementById(id.replace(/_div$/, '_DIV')); d.style.height = d.style.height == 'auto' ? '350px' : 'auto'; }
function ChangeChart(name, swf, url) { panelR(name + '_panel', url + 'chart=/app_images/charts/' + swf + '.swf&'); }
function filter(field, value) { location.href = '?validate=1&' + q + '&filter_mode=' + field + '&thefilter=' + value; }
