Namespace Pages
''' <summary>
''' Holds the stylesheet and script that every dashboard page embeds. Class names and ids must match
''' between the two functions.
''' </summary>
Public Module PageLayout

    ''' <summary>
    ''' Returns the shared stylesheet. It is fixed text with no parameters, so every page gets the
    ''' same styling.
    ''' </summary>
    Public Function GetStyles() As String
        ' Doubled quotes inside this VB literal, as in input[type=""text""], come out as single
        ' quote characters in the returned CSS. Colors are read through the custom properties in
        ' :root, and the prefers-color-scheme dark block redefines them, so the same rules work in
        ' both themes. The body is fixed to the viewport height with overflow hidden, which makes
        ' main the only scroll container the script watches. The script toggles visible-item on
        ' sub-items and visible on the back-to-top button, and its 768-pixel width check matches
        ' the breakpoint here that turns the sidebar into a horizontal strip.
        Return "
<style>
    :root {
        /* Light Mode */
        --bg-color: #f3f3f3;
        --sidebar-bg: #f3f3f3;
        --card-bg: #ffffff;
        --text-primary: #1f1f1f;
        --text-reverse: #ffffff;
        --text-secondary: #5d5d5d;
        --accent: #f000b0;
        --border: #e5e5e5;
        --nav-active-bg: #ffffff;
        --hover-bg: rgba(0,0,0,0.05);
        --radius: 8px;
        --green-start: #bbf7d0;
        --green-end: #f0fdf4;     
        --green-icon: #15803d;
        --green-icon-bg: #86efac;
        --vpn-on-title: #14532d;
        --vpn-on-subtitle: #166534;
        --grey-start: #f3f4f6;
        --grey-end: #ffffff;
        --grey-icon: #6b7280;
        --icon-bg-inactive: #e5e7eb;
        --vpn-off-title: #374151;
        --vpn-off-subtitle: #6b7280;
    }

    @media (prefers-color-scheme: dark) {
        :root {
            /* Dark Mode */
            --bg-color: #202020;
            --sidebar-bg: #202020;
            --card-bg: #2b2b2b;
            --text-primary: #ffffff;
            --text-reverse: #1f1f1f;
            --text-secondary: #999999;
            --accent: #f000b0;
            --border: #333333;
            --nav-active-bg: #323232;
            --hover-bg: rgba(255,255,255,0.05);
            --radius: 8px;
            --green-start: #1b392b; 
            --green-end: var(--card-bg);
            --green-icon: #4ade80;
            --green-icon-bg: #0e5627;
            --vpn-on-title: #4ade80;
            --vpn-on-subtitle: #86efac;
            --grey-start: #1a1a1a;  
            --grey-end: #2b2b2b;    
            --grey-icon: #555555;
            --icon-bg-inactive: #2b2b2b;
            --vpn-off-title: #f3f4f6;
            --vpn-off-subtitle: #9ca3af;
        }
    }


    * { box-sizing: border-box; }


    html {
        /* Applies scrollbar colors for Firefox */
        scrollbar-color: var(--accent) var(--bg-color);
    }

    /* Targets webkit browsers like Chrome, Edge, and Safari */
    ::-webkit-scrollbar {
        width: 12px;
        height: 12px;
    }

    /* Styles the track of the scrollbar */
    ::-webkit-scrollbar-track {
        background: var(--bg-color);
    }

    /* Styles the draggable thumb of the scrollbar */
    ::-webkit-scrollbar-thumb {
        background: var(--accent);
        border-radius: 6px;
    }

    
    body { 
        margin: 0; 
        font-family: 'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif; 
        background: var(--bg-color); 
        color: var(--text-primary); 
        display: flex; 
        height: 100vh; 
        overflow: hidden;
        -moz-user-select: none; 
        -ms-user-select: none; 
        user-select: none;
    }


    /* Enables cross-document view transitions for same-origin navigations */
    @view-transition {
        navigation: auto;
    }

    /* Defines shared animation properties for the transition */
    ::view-transition-old(root),
    ::view-transition-new(root) {
        animation-duration: 300ms;
        animation-timing-function: cubic-bezier(0.4, 0, 0.2, 1);
        animation-fill-mode: both;
    }

    /* Defines the outgoing view animation */
    ::view-transition-old(root) {
        animation-name: scale-out;
    }

    /* Defines the incoming view animation */
    ::view-transition-new(root) {
        animation-name: scale-in;
        mix-blend-mode: normal;
    }

    /* Keyframes for scaling down the outgoing page */
    @keyframes scale-out {
        from {
            opacity: 1;
            transform: scale(1);
        }

        to {
            opacity: 0;
            transform: scale(0.95);
        }
    }

    /* Keyframes for scaling up the incoming page */
    @keyframes scale-in {
        from {
            opacity: 0;
            transform: scale(1.05);
        }

        to {
            opacity: 1;
            transform: scale(1);
        }
    }


    /* --- Sidebar --- */
    aside { 
        width: 350px; 
        background: var(--sidebar-bg); 
        border-right: 1px solid var(--border); 
        display: flex; 
        flex-direction: column; 
        padding: 16px 8px; 
        flex-shrink: 0;
        z-index: 100;
    }
    
    .brand { 
        font-size: 18px; 
        font-weight: 600; 
        padding: 0 12px 16px 12px; 
        display: flex; 
        align-items: center; 
        gap: 12px; 
        color: var(--text-primary);
        border-bottom: 1px solid rgba(0,0,0,0.05);
        margin-bottom: 8px; 
    }

    .page-icon { fill: var(--text-primary); }

    nav { display: flex; flex-direction: column; gap: 1px; overflow-y: auto; flex: 1; }

    .nav-btn {
        display: flex;
        align-items: center;
        gap: 14px;
        padding: 6px 12px; 
        text-decoration: none;
        color: var(--text-primary);
        fill: var(--text-primary);
        border-radius: 6px;
        font-size: 14px;
        transition: background 0.1s, color 0.1s;
        border: 1px solid transparent;
        white-space: nowrap; 
    }
    
    .nav-btn:hover { background: rgba(0,0,0,0.05); }
    
    .nav-btn.active { 
        background: var(--nav-active-bg); 
        font-weight: 600; 
        box-shadow: 0 1px 3px rgba(0,0,0,0.04);
        border-color: var(--border);
    }
    
    .nav-btn.active svg { fill: var(--accent); color: var(--accent); stroke-width: 1px; }
    .nav-btn svg { width: 24px; height: 24px; stroke-width: 1px; flex-shrink: 0; }

    .nav-sub-item {
        margin-left: 24px;
        padding-left: 10px;
        font-size: 13px;
        position: relative;
        display: none;
        border-left: 2px solid var(--border);
        border-radius: 0 6px 6px 0;
    }
    
    .nav-sub-item.visible-item { 
        display: flex; 
        animation: expandIn 0.2s ease;
        color: var(--accent);
        border-left-color: var(--accent);
    }

    @keyframes expandIn { 
        from { opacity: 0; transform: translateY(-3px); max-height: 0; } 
        to { opacity: 1; transform: translateY(0); max-height: 40px; } 
    }

    /* --- Main Content Layout --- */
    main { 
        flex: 1; 
        overflow-y: auto; 
        padding: 0 40px; 
        scroll-behavior: smooth; 
        position: relative;
        display: flex;
        flex-direction: column;
        align-items: center; 
    }

    main > * {
        width: 100%;
        max-width: 1100px; 
    }

    .page-section { 
        padding-top: 20px;
        margin-bottom: 40px; 
        scroll-margin-top: 20px;
        min-height: auto; 
        display: flex;
        flex-direction: column;
    }
    
    #sustainability { min-height: 80vh; } 

    h1 { font-size: 18px; font-weight: 600; margin-bottom: 20px; display: flex; align-items: center; gap: 12px; }
    h2 { font-size: 14px; font-weight: 600; margin: 0 0 12px 0; color: var(--text-primary); }
    h3 { font-size: 12px; font-weight: 500; margin: 0 0 12px 0; color: var(--text-primary); }
    p  { font-size: 12px; font-weight: 400; margin: 0 0 12px 0; color: var(--text-primary); }
    span  { font-size: 12px; font-weight: 400; color: var(--text-primary); }
    ul  { font-size: 12px; font-weight: 400; color: var(--text-primary); margin-left: 24px; padding-left: 0px; }

    .text1 {font-size: 12px; font-weight: 500;}
    .text2 {font-size: 12px; font-weight: 400;}
    .text2-500 {font-size: 12px; font-weight: 500;}
    .text2-sub {font-size: 12px; font-weight: 400; color: var(--text-secondary);}
    .text3 {font-size: 10px; font-weight: 500;}

    .settings-group { margin-bottom: 20px; }
    
    .card {
        background: var(--card-bg);
        border: 1px solid var(--border);
        border-radius: var(--radius);
        padding: 20px;
        box-shadow: 0 1px 3px rgba(0,0,0,0.02);
        word-wrap: break-word; 
    }
    
    input[type=""text""], input[type=""password""] { width: 100%; max-width: 100%; -moz-user-select: none; -ms-user-select: none; user-select: none; pointer-events: none; box-sizing: border-box; font-family: 'Segoe UI Variable', 'Segoe UI', system-ui, sans-serif; }

    /* --- SETTINGS RESPONSIVE LAYOUT --- */
    .settings-row {
        display: flex;
        justify-content: space-between;
        align-items: center;
        padding: 12px 0;
        border-bottom: 1px solid var(--border);
    }

    .settings-row.no-border { border-bottom: none; }

    .settings-label {
        display: flex;
        flex-direction: column;
        text-align: left;
        width: 60%;
    }

    .settings-label-title { font-size: 12px; font-weight: 500; color: var(--text-primary); }
    .settings-label-subtitle { font-size: 10px; color: var(--text-secondary); }

    .settings-value {
        font-size: 12px;
        text-align: right;
        font-weight: 400;
        color: var(--text-primary);
        display: flex;
        align-items: center;
        justify-content: flex-end;
        fill: var(--text-primary);
    }

    .settings-value input {
        width: 250px;  
        border: 1px solid #e0e0e0; 
        border-radius: 4px; 
        background: #f9f9f9;
        font-size: 12px;
    }
    
    .settings-value input[type=""password""] {
        background: var(--card-bg);
        border: none;
    }

    @media (max-width: 768px) {
        .settings-row {
            flex-direction: column;
            gap: 8px;
            align-items: flex-start;
            text-align: left;
        }

        .settings-label {
            align-items: flex-start;
            text-align: left;
            width: 100%;
        }

        .settings-value {
            text-align: left;
            justify-content: flex-start;
            width: 100%;
        }

        .settings-value input {
            width: 100% !important;
            text-align: left;
        }
    }

    /* --- TICKET METADATA STYLING --- */
    .ticket-meta-container {
        margin-top: 10px;
        padding: 10px 12px;
        background-color: #fafafa;
        border: 1px solid var(--border);
        border-radius: 6px;
        display: flex;
        flex-direction: column;
        gap: 6px;
    }

    .ticket-meta-row {
        font-size: 12px;
        color: var(--text-secondary);
        display: flex;
        align-items: baseline;
        gap: 8px;
        line-height: 1.4;
    }

    .ticket-meta-label {
        font-weight: 600;
        color: var(--text-primary);
        min-width: 130px; 
    }

    .member-card { transition: all 0.2s; }
    .member-card:hover { background: #fafafa; }
    
    .member-card.selected, .card.selected {
        background: #f0f7ff !important;
        border-color: #f000b0 !important;
        box-shadow: 0 2px 8px rgba(0, 176, 240, 0.15);
    }

    /* --- FLOATING ACTION BUTTONS --- */
    .fab {
        position: fixed;
        width: 40px;
        height: 40px;
        border-radius: 50%;
        display: flex;
        align-items: center;
        justify-content: center;
        cursor: pointer;
        z-index: 200;
        border: 1px solid var(--border);
        box-shadow: 0px 0px 12px 4px rgba(0,0,0,0.1);
        transition: all 0.3s cubic-bezier(0.25, 0.8, 0.25, 1);
    }

    .btn-refresh {
        top: 20px;
        right: 30px;
        background: #fff;
        backdrop-filter: blur(10px);
        color: var(--text-secondary);
        z-index: 99999;
    }
    .btn-refresh:hover { background: #fff; transform: rotate(180deg); color: var(--accent); }

    .btn-back-top {
        bottom: 30px;
        right: 30px;
        background: var(--accent);
        color: white;
        border: none;
        opacity: 0;
        pointer-events: none;
        z-index: 9999999;
        transform: translateY(20px);
    }
    .btn-back-top.visible { opacity: 1; pointer-events: auto; transform: translateY(0); }
    .btn-back-top:hover { background: #f000b0; transform: translateY(-5px); box-shadow: 0 6px 20px rgba(240, 0, 176, 0.4); }

    /* --- Responsive Mobile --- */
    @media (max-width: 768px) {
        body { flex-direction: column; overflow: hidden; user-select: none; } 
        
        aside { 
            width: 100%; 
            height: auto; 
            padding: 8px 12px; 
            border-bottom: 1px solid var(--border); 
            border-right: none; 
            flex-shrink: 0;
            overflow-x: auto; 
            white-space: nowrap;
            display: block; 
            -webkit-overflow-scrolling: touch; 
        }
        
        .brand { display: none; }
        
        nav { 
            display: flex; 
            flex-direction: row; 
            gap: 4px; 
            padding-bottom: 4px; 
        }
        
        .nav-btn { 
            padding: 6px 12px; 
            justify-content: center; 
            border-radius: 16px; 
            background: var(--card-bg);
            border: 1px solid var(--border);
            height: 32px;
        }
        
        .nav-btn.active { 
            background: var(--accent); 
            color: white; 
            border-color: var(--accent);
        }
        .nav-btn.active svg { fill: white; color: white; }
        
        .nav-sub-item { 
            margin-left: 0; 
            border-left: none; 
            border: 1px solid var(--accent); 
            background: var(--accent);
        }

        .nav-btn span { font-size: 14px; margin-left: 6px; display: inline-block; }
        .nav-btn svg { width: 24px; height: 24px; margin: 0; }

        main { 
            padding: 15px; 
            padding-bottom: 80px; 
            overflow-y: auto; 
            height: 100%; 
        }
        
        .page-section { padding-top: 10px; margin-bottom: 40px; min-height: auto; }
        h1 { font-size: 22px; margin-bottom: 15px; }
        
        .btn-refresh { top: auto; bottom: 80px; right: 20px; width: 40px; height: 40px; background: #fff; color: var(--accent); border-color: var(--accent); z-index: 99999; } 
        .btn-back-top { bottom: 20px; right: 20px; z-index: 999999; }
        
        .card > div { flex-direction: column; align-items: flex-start; gap: 8px; }
        .card input { width: 100% !important; text-align: left !important; }
    }
</style>
"
    End Function

    ''' <summary>
    ''' Returns the shared page script. It depends on element ids and classes that the styles and
    ''' page markup must keep.
    ''' </summary>
    Public Function GetScripts() As String
        ' The script looks up the nav buttons, the sections and main once, when it runs, so it
        ' must come after that markup. Clicking a nav link sets isClickScrolling for 800 ms, which
        ' silences the observer and the scroll handler while the smooth scroll settles. The
        ' observer's -50% margins shrink main to its midline, so a section becomes active as it
        ' crosses the middle. At the bottom, with scrollHeight 2000, clientHeight 600 and
        ' scrollTop 1396, the gap is 4, which is under 5, so sustainability is marked active.
        ' selectMember clears every card first, so clicking the selected card again deselects it
        ' and hides the guide.
        Return "
<script>
    // --- Service Worker Registration ---
    if ('serviceWorker' in navigator) {
        window.addEventListener('load', () => {
            navigator.serviceWorker.register('/service-worker.js')
                .then(registration => {
                    console.log('SW registered: ', registration.scope);
                })
                .catch(err => {
                    console.log('SW registration failed: ', err);
                });
        });
    }

    // --- Navigation & Scroll Logic ---
    const navButtons = document.querySelectorAll('.nav-btn');
    const sections = document.querySelectorAll('.page-section');
    const mainContainer = document.querySelector('main');
    
    document.addEventListener('keydown', function(event) {
        // Disable F12 key
        if (event.key === 'F12' || event.keyCode === 123) {
            event.preventDefault();
            return false;
        }

        // Disable Ctrl and Alt key combinations
        if (event.ctrlKey || event.altKey) {
            event.preventDefault();
            return false;
        }
    });

    // --- Refresh & Context Menu Controls ---
    document.addEventListener('keydown', function(e) {
        // Disable F5
        if (e.key === 'F5' || e.keyCode === 116) {
            e.preventDefault();
        }

        // Disable Ctrl + R
        if ((e.ctrlKey || e.metaKey) && (e.key === 'r' || e.key === 'R')) {
            e.preventDefault();
        }
    });

    document.addEventListener('contextmenu', function(event) {
        event.preventDefault();
    });

    // Smooth Scroll on Click
    navButtons.forEach(btn => {
        btn.addEventListener('click', (e) => {
            e.preventDefault();
            const targetId = btn.getAttribute('href').substring(1);
            const targetSec = document.getElementById(targetId);
            if(targetSec) {
                if(targetSec.style.display === 'none') {
                     if(targetId === 'processinfo') {
                         if(window.toggleProcessInfo) window.toggleProcessInfo();
                     } else {
                         targetSec.style.display = 'block';
                     }
                }
                
                targetSec.scrollIntoView({ behavior: 'smooth', block: 'start' });
                
                isClickScrolling = true;
                updateActiveNav(targetId);
                setTimeout(() => { isClickScrolling = false; }, 800);
            }
        });
    });

    let isClickScrolling = false;

    // Intersection Observer for active nav state
    const observerOptions = {
        root: mainContainer, 
        threshold: 0,
        rootMargin: '-50% 0px -50% 0px' 
    };

    const observer = new IntersectionObserver((entries) => {
        if (isClickScrolling) return;

        entries.forEach(entry => {
            if (entry.isIntersecting) {
                updateActiveNav(entry.target.id);
            }
        });
    }, observerOptions);
    
    sections.forEach(sec => observer.observe(sec));

    mainContainer.addEventListener('scroll', () => {
        const backToTopBtn = document.getElementById('back-to-top');
        
        if (mainContainer.scrollTop > 300) {
            backToTopBtn.classList.add('visible');
        } else {
            backToTopBtn.classList.remove('visible');
        }

        if (isClickScrolling) return;

        if (mainContainer.scrollTop < 50) {
            updateActiveNav('mycomputer');
            return;
        }

        if (Math.abs(mainContainer.scrollHeight - mainContainer.scrollTop - mainContainer.clientHeight) < 5) {
             updateActiveNav('sustainability');
        }
    });

    function updateActiveNav(id) {
        navButtons.forEach(btn => {
            btn.classList.remove('active');
            if (btn.getAttribute('href') === '#' + id) {
                btn.classList.add('active');
                
                if(window.innerWidth <= 768) {
                    btn.scrollIntoView({ behavior: 'smooth', block: 'nearest', inline: 'center' });
                }
            }
        });
    }

    // --- Member Selection Logic ---
    function selectMember(name, ip, el) {
        const isCurrentlySelected = el.classList.contains('selected');
        
        document.querySelectorAll('.member-card').forEach(c => {
            c.classList.remove('selected');
            c.style.borderColor = 'transparent'; 
            c.style.backgroundColor = 'white';
        });

        const guideLink = document.getElementById('nav-guide');
        const guideSection = document.getElementById('quickguide');

        if (isCurrentlySelected) {
            guideLink.classList.remove('visible-item');
            guideLink.classList.add('hidden-item');
            guideSection.style.display = 'none';
        } else {
            el.classList.add('selected');
            el.style.borderColor = '#f000b0';
            guideLink.classList.remove('hidden-item');
            guideLink.classList.add('visible-item');
            guideSection.style.display = 'block';
            document.getElementById('qg-target-name').textContent = name;
            document.getElementById('qg-target-ip').textContent = ip;
            updateCommands(ip);
        }
    }

    function updateCommands(ip) {
        if(document.getElementById('cmd-ssh')) document.getElementById('cmd-ssh').textContent = `ssh user@${ip}`;
        if(document.getElementById('cmd-remote-desktop')) document.getElementById('cmd-remote-desktop').textContent = `mstsc/v:${ip}`;
        if(document.getElementById('cmd-port')) document.getElementById('cmd-port').textContent = `ssh -L 8080:${ip}:80 user@${ip}`;
        if(document.getElementById('cmd-route-win')) document.getElementById('cmd-route-win').textContent = `route add 172.16.10.110 mask 255.255.255.255 ${ip}`;
        if(document.getElementById('cmd-ping')) document.getElementById('cmd-ping').textContent = `ping ${ip}`;
    }

    function copyToClipboard(id) {
        const el = document.getElementById(id);
        if(!el) return;
        navigator.clipboard.writeText(el.textContent);
    }

    // --- Button Actions ---
    document.getElementById('refresh-btn').addEventListener('click', () => {
        location.reload();
    });

    document.getElementById('back-to-top').addEventListener('click', () => {
        mainContainer.scrollTo({
            top: 0,
            behavior: 'smooth'
        });
    });

</script>
"
    End Function

End Module
End Namespace
