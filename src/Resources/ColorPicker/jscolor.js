/* Gives the settings screen its old jscolor.bind() over npm @eastdesire/jscolor, which build.sh copies here as jscolor.min.js. */
(function (s) {
    document.write('<script src="' + s.src.replace(/jscolor\.js(\?.*)?$/, 'jscolor.min.js') + '"></scr' + 'ipt><script>jscolor.presets.default={hash:false,required:false};jscolor.bind=function(){jscolor.install()};</scr' + 'ipt>');
})(document.currentScript);
