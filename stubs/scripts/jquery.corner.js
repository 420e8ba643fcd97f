/* Stand-in for the jQuery corner plugin: "pattern tl tr bl br Npx" drawn with CSS border-radius or clip-path. */
(function ($) {
    var d = [[0, 1], [1, 0]], arc = [], a,
        S = { bevel: d, slide: d, dog: d, dog2: d, dog3: d, notch: [[0, 1], [1, 1], [1, 0]], jut: [[0, 1], [0.5, 1], [0.5, 0.5], [1, 0.5], [1, 0]], bite: arc, fray: [[0, 1], [0.5, 0.7], [0.3, 0.3], [0.7, 0.5], [1, 0]] },
        M = { top: 'tl tr', bottom: 'bl br', left: 'tl bl', right: 'tr br' },
        T = { tl: [0, 0, 0], tr: [1, 1, 0], br: [1, 0, 1], bl: [0, 1, 1] };
    for (a = 0; a <= 90; a += 15) arc.push([Math.sin(a * Math.PI / 180), Math.cos(a * Math.PI / 180)]);
    function px(v, s, far) { v = Math.round(v * s * 100) / 100 + 'px'; return far ? 'calc(100% - ' + v + ')' : v; }
    $.fn.corner = function (o) {
        var w = (o || '').toLowerCase().split(/\s+/), s = +((/(\d+)px/.exec(o) || [])[1] || 10), on = {}, pat, css = { overflow: 'hidden' }, pts = [];
        $.each(w, function (i, x) {
            $.each((M[x] || x).split(' '), function (j, k) { on[k] = 1; });
            if (/^[a-z]+\d?$/.test(x) && !T[x] && !M[x]) pat = x;
        });
        if (!(on.tl || on.tr || on.bl || on.br)) on = { tl: 1, tr: 1, bl: 1, br: 1 };
        if (S[pat]) {
            $.each(['tl', 'tr', 'br', 'bl'], function (i, k) {
                var t = T[k];
                $.each(on[k] ? S[pat] : [[0, 0]], function (j, p) { pts.push(px(p[t[1]], s, t[0]) + ' ' + px(p[1 - t[1]], s, t[2])); });
            });
            css.clipPath = 'polygon(' + pts.join(',') + ')';
        } else {
            $.each(T, function (k) { css['border-' + { t: 'top', b: 'bottom' }[k.charAt(0)] + '-' + { l: 'left', r: 'right' }[k.charAt(1)] + '-radius'] = on[k] ? (pat == 'long' ? 2 * s + 'px ' : '') + s + 'px' : 0; });
        }
        return this.css(css);
    };
    $.fn.corner.defaults = { useNative: true };
})(jQuery);
