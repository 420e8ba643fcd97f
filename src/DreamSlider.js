/* DreamSlider.js: slide engine of the slideshow module, needs jQuery 1.9+. */
var DS = window.DS || {};
(function ($) {
    var E = $.easing, B = {}, list = {};
    $.each(['Quad', 'Cubic', 'Quart', 'Quint', 'Expo'], function (i, n) { B[n] = function (p) { return Math.pow(p, i + 2); }; });
    $.extend(B, {
        Sine: function (p) { return 1 - Math.cos(p * Math.PI / 2); },
        Circ: function (p) { return 1 - Math.sqrt(1 - p * p); },
        Elastic: function (p) { return p === 0 || p === 1 ? p : -Math.pow(2, 8 * (p - 1)) * Math.sin(((p - 1) * 80 - 7.5) * Math.PI / 15); },
        Back: function (p) { return p * p * (3 * p - 2); },
        Bounce: function (p) { var q, k = 4; while (p < ((q = Math.pow(2, --k)) - 1) / 11) { } return 1 / Math.pow(4, 3 - k) - 7.5625 * Math.pow((q * 3 - 2) / 22 - p, 2); }
    });
    $.each(B, function (n, f) {
        E['easeIn' + n] = E['easeIn' + n] || f;
        E['easeOut' + n] = E['easeOut' + n] || function (p) { return 1 - f(1 - p); };
        E['easeInOut' + n] = E['easeInOut' + n] || function (p) { return p < 0.5 ? f(p * 2) / 2 : 1 - f(p * -2 + 2) / 2; };
    });
    $('<style>.DS-MainNavigator .DS-off{display:none!important}</style>').appendTo('head');

    function ez(e) { return E[e] ? e : 'swing'; }
    function fn(c) { return $.isFunction(c) ? c : (c ? new Function('$slideNumber', c) : $.noop); }

    function Slider(c, d) {
        // A slide may show another slider module: its elements belong to that slider, not to this one.
        function own(e) { return e.filter(function () { return !$(this).parentsUntil(c, '[id^="DreamSlider-"]').length; }); }
        function my(s) { return own(c.find(s)); }
        var me = this, it = d.introTextData || {}, sl = my('.DS-slide'), n = sl.length, p = sl.parent(),
            nav = my('.DS-MainNavigator'), items = nav.find('.DS-navItem'), bar = my('.DS-progress'),
            cur = -1, busy = 0, pend = null, playing = 0, hover = 0, rounds = 0, timer, t0 = 0,
            W = +d.w || c.width(), H = +d.h || c.height(), T = +d.transitionTime || 0, I = +d.interval || 5000,
            IT = +it.transitionTime || 0, left = I, loop = +d.loop || 0, step = d.direction == 'backward' ? -1 : 1,
            stackIntro = it.layout != 'slide', startCb = fn(d.startCallback), endCb = fn(d.endCallback),
            m = /^#?([0-9a-f]{3}|[0-9a-f]{6})$/i.exec(it.backColor || ''), op = (it.backColorOpacity == null ? 100 : +it.backColorOpacity) / 100;
        if (m) {
            m = m[1].length == 3 ? m[1].replace(/(.)/g, '$1$1') : m[1];
            m = 'rgba(' + parseInt(m.substr(0, 2), 16) + ',' + parseInt(m.substr(2, 2), 16) + ',' + parseInt(m.substr(4, 2), 16) + ',' + op + ')';
        }
        own(sl.find('.DS-introtext')).each(function () {
            var e = $(this);
            if (m) e.css('background-color', m);
            if (+it.w > 0) e.css('width', +it.w);
            if (+it.h > 0) e.css('height', +it.h);
            e.data('dsm', [parseFloat(e.css('margin-left')) || 0, parseFloat(e.css('margin-top')) || 0]).hide();
        });
        if (p.css('position') == 'static') p.css('position', 'relative');
        p.css({ overflow: 'hidden', width: W, height: H });
        sl.css({ position: 'absolute', top: 0, left: 0, width: W, height: H, overflow: 'hidden' }).hide();

        function intro(i) { return own(sl.eq(i).find('.DS-introtext')).first(); }
        function rest(e) { var k = e.data('dsm'); if (k) e.stop(true).css({ opacity: 1, marginLeft: k[0], marginTop: k[1] }).show(); return k; }
        function off(e, out) {
            var k = e.data('dsm'), o = it.orientation || '', s = /right|bottom/.test(o) ? 1 : -1;
            if (out) s = -s;
            return /^vert/.test(o) ? { marginTop: k[1] + s * H } : { marginLeft: k[0] + s * W };
        }
        function introIn(i) {
            var e = intro(i), k = rest(e);
            if (!k) return;
            if (it.transitionType == 'fade') e.css('opacity', 0).animate({ opacity: 1 }, IT, ez(it.effect));
            else e.css(off(e)).animate({ marginLeft: k[0], marginTop: k[1] }, IT, ez(it.effect));
        }
        function introOut(i, done) {
            var e = intro(i), x = it.exitbehavior;
            if (!e.length || !e.is(':visible') || !x || x == 'none') return done();
            e.stop(true).animate(it.transitionType == 'fade' ? { opacity: 0 } : off(e, x == 'continue'), IT, ez(it.effect), function () { e.hide(); done(); });
        }
        function btn() {
            nav.find('.play').toggleClass('DS-off', !!playing);
            nav.find('.pause').toggleClass('DS-off', !playing);
        }
        function stop() {
            if (t0) left = Math.max(0, left - (new Date() - t0));
            t0 = 0; clearTimeout(timer); bar.stop(true);
        }
        function run() {
            stop();
            if (!playing || hover || busy || cur < 0 || n < 2) return;
            t0 = +new Date();
            bar.animate({ width: '100%' }, left, 'linear');
            timer = setTimeout(adv, left);
        }
        function adv() {
            var i = cur + step;
            t0 = 0;
            if ((i >= n || i < 0) && loop > 0 && ++rounds >= loop) { playing = 0; left = I; btn(); return; }
            go(i, step);
        }
        function arrive(i) {
            cur = i;
            sl.removeClass('DS-active').eq(i).addClass('DS-active');
            items.removeClass('active').eq(i).addClass('active');
            if (stackIntro) introIn(i); else rest(intro(i));
            left = I; bar.css('width', 0);
            startCb.call(me, i);
            run();
        }
        function go(i, sg) {
            if (cur < 0 || !n) return;
            i = (i % n + n) % n;
            if (busy) { pend = [i, sg]; return; }
            if (i == cur) return;
            stop(); busy = 1;
            var o = cur, a = sl.eq(o), b = sl.eq(i);
            sg = sg || (i > o ? 1 : -1);
            endCb.call(me, o);
            introOut(o, function () {
                var k = d.orientation == 'horizontal' ? 'left' : 'top', D = (k == 'left' ? W : H) * sg, pa = {}, pb = {}, st = d.slideLayout == 'stack';
                a.css('z-index', 1);
                b.css({ zIndex: 2, left: 0, top: 0, opacity: 1 }).show();
                if (!stackIntro) rest(intro(i));
                if (d.transitionType == 'fade') { b.css('opacity', 0); pb.opacity = 1; if (!st) pa.opacity = 0; }
                else { b.css(k, D); pb[k] = 0; if (!st) pa[k] = -D; }
                a.animate(pa, T, ez(d.effect));
                b.animate(pb, T, ez(d.effect), function () {
                    a.stop(true).hide().css({ left: 0, top: 0, opacity: 1 });
                    busy = 0;
                    arrive(i);
                    if (pend) { var q = pend; pend = null; go(q[0], q[1]); }
                });
            });
        }

        me.play = function () { if (loop > 0 && rounds >= loop) rounds = 0; playing = 1; btn(); run(); };
        me.pause = function () { stop(); playing = 0; btn(); };
        me.next = function () { go(cur + 1, 1); };
        me.prev = function () { go(cur - 1, -1); };
        me.go = function (k) { go(k - 1); };
        me.dir = function (s) { step = s; me.play(); };
        me.start = function () { rounds = 0; var a = (+d.active || 1) - 1; me.play(); go(a); };

        items.each(function (k) {
            $(this).on(/over/i.test(d.rotationAction) ? 'mouseenter' : 'click', function (e) { e.preventDefault(); go(k); });
        });
        nav.find('.play').click(function (e) { e.preventDefault(); me.play(); });
        nav.find('.pause').click(function (e) { e.preventDefault(); me.pause(); });
        my('.DS-prev').click(function (e) { e.preventDefault(); me.prev(); });
        my('.DS-next').click(function (e) { e.preventDefault(); me.next(); });
        if (d.enableMainNavigator === false) nav.hide();
        if (d.enableProgressBar === false) my('.DS-progressbar').hide();
        if (d.autoPause) c.hover(function () { hover = 1; stop(); }, function () { hover = 0; run(); });
        if (d.mouseAutoScrollOnSlides) p.on('onwheel' in document ? 'wheel' : 'mousewheel DOMMouseScroll', function (e) {
            var o = e.originalEvent, v = o.deltaY || o.detail || -o.wheelDelta;
            if (!v) return;
            e.preventDefault();
            if (!busy) go(cur + (v > 0 ? 1 : -1), v > 0 ? 1 : -1);
        });

        playing = d.autoStart ? 1 : 0;
        btn();
        if (!n) return;
        var pl = my('.DS-preloader').show();
        setTimeout(function () {
            var a = Math.min(Math.max((+d.active || 1) - 1, 0), n - 1);
            pl.fadeOut(200);
            sl.eq(a).css('z-index', 2).show();
            arrive(a);
        }, +d.loadTime || 0);
    }

    function call(id, f, a) { var s = list[id]; if (s) s[f](a); }
    DS.application = DS.application || {};
    DS.application.slideShow = {
        list: list,
        make: function (d) { $(function () { var c = $('#' + d.id); if (c.length) list[d.id] = new Slider(c, d); }); },
        'goto': function (id, k) { call(id, 'go', k); }
    };
    $.each({ start: 'start', play: 'play', pause: 'pause', next: 'next', Previous: 'prev' }, function (k, f) { DS[k] = function (id) { call(id, f); }; });
    DS.forward = function (id) { call(id, 'dir', 1); };
    DS.backward = function (id) { call(id, 'dir', -1); };
})(jQuery);
